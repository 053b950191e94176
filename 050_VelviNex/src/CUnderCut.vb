' Holds the data of one undercut (recess) as a COM-visible object, with no validation or
' computation. It stores the undercut's placement (a center point and an axis vector) and its
' sizes and angles as numbers. Identifying strings tie it to a net, a component, a machining face
' and a parent cavity, and two flags record its status. Up to seven slots each hold machining
' operation, tool, diameter and depth text, plus ten free text slots. Numbered properties and the
' indexed Get/Set functions read and write the same array slots, so a value written one way is
' seen the other way; reads return the last value written or the type default.
Option Explicit

''<summary>
''UnderCut(Recess)
''</summary>
<ComClass(CUnderCut.ClassId, CUnderCut.InterfaceId, CUnderCut.EventsId)> _
Public Class CUnderCut

    ''' <summary>
    ''' The ComClass attribute above takes these three constants as the COM class, interface and
    ''' events identifiers, so changing any of them gives the class a new COM identity and breaks
    ''' clients registered against the old values.
    ''' </summary>
    Public Const ClassId As String = "7e92eae2-aa33-46e0-9ae9-750178261fd0"
    Public Const InterfaceId As String = "488d7249-2189-46ca-8967-8aec35f95de4"
    Public Const EventsId As String = "cafa410c-70a3-4d2c-a9f5-e4d1b1c6de92"

    Private mvarAngleRotation As String = String.Empty
    Private mvarAngleBeta As String = String.Empty
    ''<summary>
    ''Center point of UnderCut
    ''</summary>
    Private mvarUnderCutCenterModelCord As Cavity.CenterPoint
    ''<summary>
    ''UnderCut axis unit vector
    ''</summary>
    Private mvarUnderCutAxis As Cavity.CavityUnitVector
    ''<summary>
    ''UnderCut diameter
    ''</summary>
    Private mvarUnderCutDiameter As Double
    ''<summary>
    ''UnderCut height
    ''</summary>
    Private mvarUnderCutHeight As Double
    ''<summary>
    ''UnderCut depth
    ''</summary>
    Private mvarUnderCutDepth As Double
    ''<summary>
    ''offset distance
    ''</summary>
    Private mvarUnderCutOffsetDistance As Double
    ''<summary>
    ''UnderCut rotation
    ''</summary>
    Private mvarUnderCutRotation As Double
    ''<summary>
    ''UnderCut beta
    ''</summary>
    Private mvarUnderCutAngleBeta As Double
    ''<summary>
    ''UnderCut net name
    ''</summary>
    Private mvarUnderCutNetName As String = String.Empty
    ''<summary>
    ''UnderCutID
    ''</summary>
    Private mvarUnderCutID As String = String.Empty
    ''<summary>
    ''component ID
    ''</summary>
    Private mvarUnderCutComponentID As String = String.Empty
    ''<summary>
    ''underCut machining face id
    ''</summary>
    Private mvarUnderCutMachining As String = String.Empty
    ''<summary>
    ''UnderCut parent Cavityid
    ''</summary>
    Private mvarUnderCutParentCavityID As String = String.Empty
    ''<summary>
    ''If UnderCut is active return True otherwise False
    ''</summary>
    Private mvarIsActive As Boolean

    ''' <summary>
    ''' Unlike the ID and name strings, which start as String.Empty, this field has no initializer,
    ''' so Comments returns Nothing until a caller assigns it.
    ''' </summary>
    Private mvarComments As String
    ''' <summary>
    ''' Declaring Free(10) creates 11 elements, indices 0 to 10. Free1 to Free10 map to indices 1 to
    ''' 10, and no shown member reads or writes index 0. Each element starts as Nothing, not an
    ''' empty string.
    ''' </summary>
    Private Free(10) As String
    ''' <summary>
    ''' Each machining array declared with (7) has 8 slots, indices 0 to 7. The numbered properties
    ''' cover indices 1 to 7, while the indexed Get/Set functions below also reach index 0.
    ''' </summary>
    Private mvarMachineDia(7) As String
    Private mvarMachineOperation(7) As String
    Private mvarMachineTool(7) As String
    Private mvarMachineDepth(7) As String
    ''' <summary>
    ''' Boolean default False applies until IsBuiltInCavity is set; it is stored independently and
    ''' is not derived from ParentCavityID or any other field.
    ''' </summary>
    Private mvarIsBuiltInCavity As Boolean

    ''' <summary>
    ''' COM clients can only create a class that has a public parameterless constructor, so this
    ''' constructor must stay. When it runs, the field initializers set the ID and name strings to
    ''' String.Empty and allocate the four machining arrays and the Free array.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' The center point is stored and returned exactly as assigned, with no checks. Until it is
    ''' set, it holds the default value of Cavity.CenterPoint.
    ''' </summary>
    Public Property UnderCutCenterModelCord() As Cavity.CenterPoint
        Get
            UnderCutCenterModelCord = mvarUnderCutCenterModelCord
        End Get
        Set(ByVal vData As Cavity.CenterPoint)
            mvarUnderCutCenterModelCord = vData
        End Set
    End Property

    ''' <summary>
    ''' Nothing here normalizes the vector, so whatever Cavity.CavityUnitVector is assigned is
    ''' returned as is, even if its length is not 1.
    ''' </summary>
    Public Property Axis() As Cavity.CavityUnitVector
        Get
            Axis = mvarUnderCutAxis
        End Get
        Set(ByVal vData As Cavity.CavityUnitVector)
            mvarUnderCutAxis = vData
        End Set
    End Property

    ''' <summary>
    ''' Diameter, Height, Depth and OffsetDistance are plain Doubles that start at 0. Any value,
    ''' including negative ones, is accepted and returned unchanged, and no units are applied here.
    ''' </summary>
    Public Property Diameter() As Double
        Get
            Diameter = mvarUnderCutDiameter
        End Get
        Set(ByVal vData As Double)
            mvarUnderCutDiameter = vData
        End Set
    End Property

    Public Property Height() As Double
        Get
            Height = mvarUnderCutHeight
        End Get
        Set(ByVal vData As Double)
            mvarUnderCutHeight = vData
        End Set
    End Property

    Public Property Depth() As Double
        Get
            Depth = mvarUnderCutDepth
        End Get
        Set(ByVal vData As Double)
            mvarUnderCutDepth = vData
        End Set
    End Property

    Public Property OffsetDistance() As Double
        Get
            OffsetDistance = mvarUnderCutOffsetDistance
        End Get
        Set(ByVal vData As Double)
            mvarUnderCutOffsetDistance = vData
        End Set
    End Property

    ''' <summary>
    ''' Rotation and AngleBeta are stored as plain numbers with no unit conversion or range
    ''' wrapping; for example, a value of 370 is returned as 370, not 10.
    ''' </summary>
    Public Property Rotation() As Double
        Get
            Rotation = mvarUnderCutRotation
        End Get
        Set(ByVal vData As Double)
            mvarUnderCutRotation = vData
        End Set
    End Property

    Public Property AngleBeta() As Double
        Get
            AngleBeta = mvarUnderCutAngleBeta
        End Get
        Set(ByVal vData As Double)
            mvarUnderCutAngleBeta = vData
        End Set
    End Property

    ''' <summary>
    ''' The net name, like the ID strings below, starts as String.Empty, so an undercut that was
    ''' never named reads back as an empty string rather than Nothing.
    ''' </summary>
    Public Property NetName() As String
        Get
            NetName = mvarUnderCutNetName
        End Get
        Set(ByVal vData As String)
            mvarUnderCutNetName = vData
        End Set
    End Property

    ''' <summary>
    ''' MachiningID is backed by mvarUnderCutMachining; the property name and the field name differ,
    ''' so search for the field when tracing writes.
    ''' </summary>
    Public Property MachiningID() As String
        Get
            MachiningID = mvarUnderCutMachining
        End Get
        Set(ByVal vData As String)
            mvarUnderCutMachining = vData
        End Set
    End Property

    Public Property UnderCutID() As String
        Get
            UnderCutID = mvarUnderCutID
        End Get
        Set(ByVal vData As String)
            mvarUnderCutID = vData
        End Set
    End Property

    Public Property ComponentID() As String
        Get
            ComponentID = mvarUnderCutComponentID
        End Get
        Set(ByVal vData As String)
            mvarUnderCutComponentID = vData
        End Set
    End Property

    ''' <summary>
    ''' ParentCavityID only stores the text it is given; nothing in this class checks that the
    ''' referenced cavity exists.
    ''' </summary>
    Public Property ParentCavityID() As String
        Get
            ParentCavityID = mvarUnderCutParentCavityID
        End Get
        Set(ByVal vData As String)
            mvarUnderCutParentCavityID = vData
        End Set
    End Property

    ''' <summary>
    ''' IsActive reads False until a caller sets it, because a Boolean field defaults to False.
    ''' </summary>
    Public Property IsActive() As Boolean
        Get
            IsActive = mvarIsActive
        End Get
        Set(ByVal vData As Boolean)
            mvarIsActive = vData
        End Set
    End Property

    ''' <summary>
    ''' Each FreeN property reads and writes Free(N); for example, setting Free3 to "A" stores "A"
    ''' at index 3, and Free3 then returns "A".
    ''' </summary>
    Public Property Free1() As String
        Get
            Free1 = Free(1)
        End Get
        Set(ByVal vData As String)
            Free(1) = vData
        End Set
    End Property

    Public Property Free2() As String
        Get
            Free2 = Free(2)
        End Get
        Set(ByVal vData As String)
            Free(2) = vData
        End Set
    End Property

    Public Property Free3() As String
        Get
            Free3 = Free(3)
        End Get
        Set(ByVal vData As String)
            Free(3) = vData
        End Set
    End Property

    Public Property Free4() As String
        Get
            Free4 = Free(4)
        End Get
        Set(ByVal vData As String)
            Free(4) = vData
        End Set
    End Property

    Public Property Free5() As String
        Get
            Free5 = Free(5)
        End Get
        Set(ByVal vData As String)
            Free(5) = vData
        End Set
    End Property

    Public Property Free6() As String
        Get
            Free6 = Free(6)
        End Get
        Set(ByVal vData As String)
            Free(6) = vData
        End Set
    End Property

    Public Property Free7() As String
        Get
            Free7 = Free(7)
        End Get
        Set(ByVal vData As String)
            Free(7) = vData
        End Set
    End Property

    Public Property Free8() As String
        Get
            Free8 = Free(8)
        End Get
        Set(ByVal vData As String)
            Free(8) = vData
        End Set
    End Property

    Public Property Free9() As String
        Get
            Free9 = Free(9)
        End Get
        Set(ByVal vData As String)
            Free(9) = vData
        End Set
    End Property

    Public Property Free10() As String
        Get
            Free10 = Free(10)
        End Get
        Set(ByVal vData As String)
            Free(10) = vData
        End Set
    End Property

    ''' <summary>
    ''' The tool properties are declared from 7 down to 1, but each MachineToolN still maps directly
    ''' to index N of mvarMachineTool. The same holds for the operation, diameter and depth groups.
    ''' </summary>
    Public Property MachineTool7() As String
        Get
            MachineTool7 = mvarMachineTool(7)
        End Get
        Set(ByVal vData As String)
            mvarMachineTool(7) = vData
        End Set
    End Property

    Public Property MachineTool6() As String
        Get
            MachineTool6 = mvarMachineTool(6)
        End Get
        Set(ByVal vData As String)
            mvarMachineTool(6) = vData
        End Set
    End Property

    Public Property MachineTool5() As String
        Get
            MachineTool5 = mvarMachineTool(5)
        End Get
        Set(ByVal vData As String)
            mvarMachineTool(5) = vData
        End Set
    End Property

    Public Property MachineTool4() As String
        Get
            MachineTool4 = mvarMachineTool(4)
        End Get
        Set(ByVal vData As String)
            mvarMachineTool(4) = vData
        End Set
    End Property

    Public Property MachineTool3() As String
        Get
            MachineTool3 = mvarMachineTool(3)
        End Get
        Set(ByVal vData As String)
            mvarMachineTool(3) = vData
        End Set
    End Property

    Public Property MachineTool2() As String
        Get
            MachineTool2 = mvarMachineTool(2)
        End Get
        Set(ByVal vData As String)
            mvarMachineTool(2) = vData
        End Set
    End Property

    Public Property MachineTool1() As String
        Get
            MachineTool1 = mvarMachineTool(1)
        End Get
        Set(ByVal vData As String)
            mvarMachineTool(1) = vData
        End Set
    End Property

    ''' <summary>
    ''' MachineOperationN and GetMachineOperation(N) share one slot; for example, after
    ''' SetMachineOperation(5, "Drill"), MachineOperation5 returns "Drill".
    ''' </summary>
    Public Property MachineOperation7() As String
        Get
            MachineOperation7 = mvarMachineOperation(7)
        End Get
        Set(ByVal vData As String)
            mvarMachineOperation(7) = vData
        End Set
    End Property

    Public Property MachineOperation6() As String
        Get
            MachineOperation6 = mvarMachineOperation(6)
        End Get
        Set(ByVal vData As String)
            mvarMachineOperation(6) = vData
        End Set
    End Property

    Public Property MachineOperation5() As String
        Get
            MachineOperation5 = mvarMachineOperation(5)
        End Get
        Set(ByVal vData As String)
            mvarMachineOperation(5) = vData
        End Set
    End Property

    Public Property MachineOperation4() As String
        Get
            MachineOperation4 = mvarMachineOperation(4)
        End Get
        Set(ByVal vData As String)
            mvarMachineOperation(4) = vData
        End Set
    End Property

    Public Property MachineOperation3() As String
        Get
            MachineOperation3 = mvarMachineOperation(3)
        End Get
        Set(ByVal vData As String)
            mvarMachineOperation(3) = vData
        End Set
    End Property

    Public Property MachineOperation2() As String
        Get
            MachineOperation2 = mvarMachineOperation(2)
        End Get
        Set(ByVal vData As String)
            mvarMachineOperation(2) = vData
        End Set
    End Property

    Public Property MachineOperation1() As String
        Get
            MachineOperation1 = mvarMachineOperation(1)
        End Get
        Set(ByVal vData As String)
            mvarMachineOperation(1) = vData
        End Set
    End Property

    ''' <summary>
    ''' Diameters are kept as text in mvarMachineDia, separate from the numeric Diameter property.
    ''' No conversion links the two, so changing one leaves the other untouched.
    ''' </summary>
    Public Property MachineDia7() As String
        Get
            MachineDia7 = mvarMachineDia(7)
        End Get
        Set(ByVal vData As String)
            mvarMachineDia(7) = vData
        End Set
    End Property

    Public Property MachineDia6() As String
        Get
            MachineDia6 = mvarMachineDia(6)
        End Get
        Set(ByVal vData As String)
            mvarMachineDia(6) = vData
        End Set
    End Property

    Public Property MachineDia5() As String
        Get
            MachineDia5 = mvarMachineDia(5)
        End Get
        Set(ByVal vData As String)
            mvarMachineDia(5) = vData
        End Set
    End Property

    Public Property MachineDia4() As String
        Get
            MachineDia4 = mvarMachineDia(4)
        End Get
        Set(ByVal vData As String)
            mvarMachineDia(4) = vData
        End Set
    End Property

    Public Property MachineDia3() As String
        Get
            MachineDia3 = mvarMachineDia(3)
        End Get
        Set(ByVal vData As String)
            mvarMachineDia(3) = vData
        End Set
    End Property

    Public Property MachineDia2() As String
        Get
            MachineDia2 = mvarMachineDia(2)
        End Get
        Set(ByVal vData As String)
            mvarMachineDia(2) = vData
        End Set
    End Property

    Public Property MachineDia1() As String
        Get
            MachineDia1 = mvarMachineDia(1)
        End Get
        Set(ByVal vData As String)
            mvarMachineDia(1) = vData
        End Set
    End Property

    ''' <summary>
    ''' Depths are kept as text in mvarMachineDepth, separate from the numeric Depth property, and
    ''' the two are not kept in step.
    ''' </summary>
    Public Property MachineDepth7() As String
        Get
            MachineDepth7 = mvarMachineDepth(7)
        End Get
        Set(ByVal vData As String)
            mvarMachineDepth(7) = vData
        End Set
    End Property

    Public Property MachineDepth6() As String
        Get
            MachineDepth6 = mvarMachineDepth(6)
        End Get
        Set(ByVal vData As String)
            mvarMachineDepth(6) = vData
        End Set
    End Property

    Public Property MachineDepth5() As String
        Get
            MachineDepth5 = mvarMachineDepth(5)
        End Get
        Set(ByVal vData As String)
            mvarMachineDepth(5) = vData
        End Set
    End Property

    Public Property MachineDepth4() As String
        Get
            MachineDepth4 = mvarMachineDepth(4)
        End Get
        Set(ByVal vData As String)
            mvarMachineDepth(4) = vData
        End Set
    End Property

    Public Property MachineDepth3() As String
        Get
            MachineDepth3 = mvarMachineDepth(3)
        End Get
        Set(ByVal vData As String)
            mvarMachineDepth(3) = vData
        End Set
    End Property

    Public Property MachineDepth2() As String
        Get
            MachineDepth2 = mvarMachineDepth(2)
        End Get
        Set(ByVal vData As String)
            mvarMachineDepth(2) = vData
        End Set
    End Property

    ''' <summary>
    ''' Comments sits between the depth properties but is independent of the depth array; it only
    ''' wraps mvarComments.
    ''' </summary>
    Public Property Comments() As String
        Get
            Comments = mvarComments
        End Get
        Set(ByVal vData As String)
            mvarComments = vData
        End Set
    End Property

    Public Property MachineDepth1() As String
        Get
            MachineDepth1 = mvarMachineDepth(1)
        End Get
        Set(ByVal vData As String)
            mvarMachineDepth(1) = vData
        End Set
    End Property

    ''' <summary>
    ''' vData is the slot index, valid from 0 to 7. For example, 3 writes the same slot as
    ''' MachineOperation3. An index of 8 or more, or a negative index, raises
    ''' IndexOutOfRangeException and leaves the array unchanged.
    ''' </summary>
    Public Function SetMachineOperation(ByVal vData As Short, ByVal machineString As String) As Object
        mvarMachineOperation(vData) = machineString
    End Function
    ''' <summary>
    ''' Returns Nothing for a slot that was never written. It raises IndexOutOfRangeException for
    ''' any index outside 0 to 7, so callers looping over slots should stay within that range.
    ''' </summary>
    Public Function GetMachineOperation(ByVal vData As Short) As String
        GetMachineOperation = mvarMachineOperation(vData)
    End Function

    ''' <summary>
    ''' Writes the diameter text for slot vData, with the same 0 to 7 range as the other indexed
    ''' setters; for example, SetMachineDia(2, "0.25") makes MachineDia2 return "0.25".
    ''' </summary>
    Public Function SetMachineDia(ByVal vData As Short, ByVal machineString As String) As Object
        mvarMachineDia(vData) = machineString
    End Function
    ''' <summary>
    ''' Reads the diameter text for slot vData, with the same range and the same Nothing-on-unset
    ''' behaviour as GetMachineOperation.
    ''' </summary>
    Public Function GetMachineDia(ByVal vData As Short) As String
        GetMachineDia = mvarMachineDia(vData)
    End Function

    ''' <summary>
    ''' Writes the depth text for slot vData into mvarMachineDepth, which MachineDepth1 to
    ''' MachineDepth7 also read, so the change shows through those properties at once.
    ''' </summary>
    Public Function SetMachineDepth(ByVal vData As Short, ByVal machineString As String) As Object
        mvarMachineDepth(vData) = machineString
    End Function
    ''' <summary>
    ''' Reads the depth text for slot vData; index 0 is only reachable through this pair of
    ''' functions, because the numbered properties start at 1.
    ''' </summary>
    Public Function GetMachineDepth(ByVal vData As Short) As String
        GetMachineDepth = mvarMachineDepth(vData)
    End Function

    ''' <summary>
    ''' Writes the tool text for slot vData; for example, SetMachineTool(7, "T7") is seen through
    ''' MachineTool7, and index 8 raises IndexOutOfRangeException.
    ''' </summary>
    Public Function SetMachineTool(ByVal vData As Short, ByVal machineString As String) As Object
        mvarMachineTool(vData) = machineString
    End Function
    ''' <summary>
    ''' Reads the tool text for slot vData from mvarMachineTool, returning Nothing for a slot that
    ''' was never set.
    ''' </summary>
    Public Function GetMachineTool(ByVal vData As Short) As String
        GetMachineTool = mvarMachineTool(vData)
    End Function

    ''' <summary>
    ''' IsBuiltInCavity is a stored flag only; no other member of this class reads it or changes its
    ''' behaviour based on it.
    ''' </summary>
    Public Property IsBuiltInCavity() As Boolean
        Get
            IsBuiltInCavity = mvarIsBuiltInCavity
        End Get
        Set(ByVal vData As Boolean)
            mvarIsBuiltInCavity = vData
        End Set
    End Property

End Class

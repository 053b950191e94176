''' <summary>
''' Holds the data of one slot as a COM-visible record: ID strings tying it to a component, a parent
''' cavity and a machining entry, a net name, its geometry as a center point, an axis and several
''' Double sizes, an active flag, free-text fields and up to seven machining steps. No member
''' computes anything; each one only stores or returns a field. Each machining step is spread over
''' four parallel String arrays (tool, operation, diameter, depth) that share one index. That index
''' is reached either through numbered properties such as MachineTool3 or through Set/Get functions
''' that take it as a Short. No call order is required.
''' </summary>
<ComClass(CSlot.ClassId, CSlot.InterfaceId, CSlot.EventsId)> _
Public Class CSlot

#Region "COM GUIDs"
    ''' <summary>
    ''' These three GUIDs, passed to ComClass, fix the COM class, interface and event interface
    ''' identities, so clients registered or built against them stop working if they change.
    ''' </summary>
    Public Const ClassId As String = "2588e65c-53cf-48c3-b563-f620af135c63"
    Public Const InterfaceId As String = "6e4f0a11-a594-4141-8870-86782560a757"
    Public Const EventsId As String = "b9dc0a03-be18-4735-bf6a-ec94997f5757"
#End Region
    
    'Declare Local Variables
    Private mvarAngleRotation As String = String.Empty

    Private mvarAngleBeta As String = String.Empty

    ''' <summary>
    ''' Axis stores and returns whatever value was assigned, without checking that it is a unit
    ''' vector.
    ''' </summary>
    Private mvarSlotAxis As Cavity.CavityUnitVector

    ''' <summary>
    ''' SlotCenterModelCord stores and returns its value as assigned, with no conversion between
    ''' coordinate systems.
    ''' </summary>
    Private mvarSlotCenterModelCord As Cavity.CenterPoint

    ''' <summary>
    ''' Identity strings start as String.Empty, so a newly created slot reads empty IDs rather than
    ''' Nothing.
    ''' </summary>
    Private mvarSlotID As String = String.Empty

    Private mvarSlotComponentID As String = String.Empty

    Private mvarSlotMachining As String = String.Empty

    Private mvarSlotParentCavityID As String = String.Empty

    ''' <summary>
    ''' Geometry values start at 0.0 and accept any Double, including negative values, because no
    ''' setter checks its input.
    ''' </summary>
    Private mvarSlotDiameter As Double

    Private mvarSlotWidth As Double

    Private mvarSlotDepth As Double

    Private mvarSlotRotation As Double

    Private mvarSlotAngleBeta As Double

    Private mvarSlotNetName As String = String.Empty

    ''' <summary>
    ''' False until set, so a newly created slot reads as inactive.
    ''' </summary>
    Private mvarIsActive As Boolean

    ''' <summary>
    ''' Unlike the other scalar strings, this field has no initializer, so Comments returns Nothing
    ''' until it is assigned.
    ''' </summary>
    Private mvarComments As String
    'Free String Properties
    Private Free(10) As String

    'Machining String properties
    Private mvarMachineDia(7) As String

    ''' <summary>
    ''' Each machining array is declared with upper bound 7, which gives elements 0 to 7. The
    ''' numbered properties use indices 1 to 7, so index 0 is reachable only through the Set/Get
    ''' functions.
    ''' </summary>
    Private mvarMachineOperation(7) As String

    ''' <summary>
    ''' Entries at the same index in the tool, operation, diameter and depth arrays describe one
    ''' machining step. Every element is Nothing until written.
    ''' </summary>
    Private mvarMachineTool(7) As String

    ''' <summary>
    ''' Step depth and diameter are kept as text, are never parsed here, and do not affect the
    ''' slot's Double Depth or Diameter.
    ''' </summary>
    Private mvarMachineDepth(7) As String

    ''' <summary>
    ''' A public parameterless constructor lets COM clients create the object; every field keeps its
    ''' declared default.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub
    
    Public Property SlotCenterModelCord() As Cavity.CenterPoint
        Get
            ' Assigning to the property name sets the value the getter returns, as a Return
            ' statement would; every property below uses this pattern.
            SlotCenterModelCord = mvarSlotCenterModelCord
        End Get
        Set(ByVal value As Cavity.CenterPoint)
            mvarSlotCenterModelCord = value
        End Set
    End Property
    Public Property Axis() As Cavity.CavityUnitVector
        Get
            Axis = mvarSlotAxis
        End Get
        Set(ByVal value As Cavity.CavityUnitVector)
            mvarSlotAxis = value
        End Set
    End Property
    ''' <summary>
    ''' Diameter, Width, Depth, Rotation and AngleBeta each map to their own Double field, with no
    ''' unit conversion or range check.
    ''' </summary>
    Public Property Diameter() As Double
        Get
            Diameter = mvarSlotDiameter
        End Get
        Set(ByVal value As Double)
            mvarSlotDiameter = value
        End Set
    End Property
    Public Property Width() As Double
        Get
            Width = mvarSlotWidth
        End Get
        Set(ByVal value As Double)
            mvarSlotWidth = value
        End Set
    End Property
    Public Property Depth() As Double
        Get
            Depth = mvarSlotDepth
        End Get
        Set(ByVal value As Double)
            mvarSlotDepth = value
        End Set
    End Property
    Public Property Rotation() As Double
        Get
            Rotation = mvarSlotRotation
        End Get
        Set(ByVal value As Double)
            mvarSlotRotation = value
        End Set
    End Property
    Public Property AngleBeta() As Double
        Get
            AngleBeta = mvarSlotAngleBeta
        End Get
        Set(ByVal value As Double)
            mvarSlotAngleBeta = value
        End Set
    End Property
    Public Property NetName() As String
        Get
            NetName = mvarSlotNetName
        End Get
        Set(ByVal value As String)
            mvarSlotNetName = value
        End Set
    End Property
    ''' <summary>
    ''' MachiningID reads and writes one ID string, separate from the four per-step machining
    ''' arrays.
    ''' </summary>
    Public Property MachiningID() As String
        Get
            MachiningID = mvarSlotMachining
        End Get
        Set(ByVal value As String)
            mvarSlotMachining = value
        End Set
    End Property
    Public Property SlotID() As String
        Get
            SlotID = mvarSlotID
        End Get
        Set(ByVal value As String)
            mvarSlotID = value
        End Set
    End Property
    Public Property ComponentID() As String
        Get
            ComponentID = mvarSlotComponentID
        End Get
        Set(ByVal value As String)
            mvarSlotComponentID = value
        End Set
    End Property
    ''' <summary>
    ''' The slot links to its cavity only through this ID string; no cavity object is held.
    ''' </summary>
    Public Property ParentCavityID() As String
        Get
            ParentCavityID = mvarSlotParentCavityID
        End Get
        Set(ByVal value As String)
            mvarSlotParentCavityID = value
        End Set
    End Property
    Public Property IsActive() As Boolean
        Get
            IsActive = mvarIsActive
        End Get
        Set(ByVal value As Boolean)
            mvarIsActive = value
        End Set
    End Property

    'Free Strings
    
    Public Property Free1() As String
        Get
            ' Free(10) has elements 0 to 10. Free1 to Free10 use indices 1 to 10, so no property
            ' reaches index 0, and each element is Nothing until its property is set.
            Free1 = Free(1)
        End Get
        Set(ByVal value As String)
            Free(1) = value
        End Set
    End Property

    
    Public Property Free2() As String
        Get
            Free2 = Free(2)
        End Get
        Set(ByVal value As String)
            Free(2) = value
        End Set
    End Property

    
    Public Property Free3() As String
        Get
            Free3 = Free(3)
        End Get
        Set(ByVal value As String)
            Free(3) = value
        End Set
    End Property

    
    Public Property Free4() As String
        Get
            Free4 = Free(4)
        End Get
        Set(ByVal value As String)
            Free(4) = value
        End Set
    End Property

    
    Public Property Free5() As String
        Get
            Free5 = Free(5)
        End Get
        Set(ByVal value As String)
            Free(5) = value
        End Set
    End Property

    
    Public Property Free6() As String
        Get
            Free6 = Free(6)
        End Get
        Set(ByVal value As String)
            Free(6) = value
        End Set
    End Property

    
    Public Property Free7() As String
        Get
            Free7 = Free(7)
        End Get
        Set(ByVal value As String)
            Free(7) = value
        End Set
    End Property

    
    Public Property Free8() As String
        Get
            Free8 = Free(8)
        End Get
        Set(ByVal value As String)
            Free(8) = value
        End Set
    End Property

    
    Public Property Free9() As String
        Get
            Free9 = Free(9)
        End Get
        Set(ByVal value As String)
            Free(9) = value
        End Set
    End Property

    
    Public Property Free10() As String
        Get
            ' Index 10 is the highest the Free array allows.
            Free10 = Free(10)
        End Get
        Set(ByVal value As String)
            Free(10) = value
        End Set
    End Property

    
    Public Property MachineTool7() As String
        Get
            ' Index 7 is the arrays' upper bound. MachineToolN is the same element as
            ' GetMachineTool(N), so a value written through one is read back through the other.
            MachineTool7 = mvarMachineTool(7)
        End Get
        Set(ByVal value As String)
            mvarMachineTool(7) = value
        End Set
    End Property

    
    Public Property MachineTool6() As String
        Get
            MachineTool6 = mvarMachineTool(6)
        End Get
        Set(ByVal value As String)
            mvarMachineTool(6) = value
        End Set
    End Property

    
    Public Property MachineTool5() As String
        Get
            MachineTool5 = mvarMachineTool(5)
        End Get
        Set(ByVal value As String)
            mvarMachineTool(5) = value
        End Set
    End Property

    
    Public Property MachineTool4() As String
        Get
            MachineTool4 = mvarMachineTool(4)
        End Get
        Set(ByVal value As String)
            mvarMachineTool(4) = value
        End Set
    End Property

    
    Public Property MachineTool3() As String
        Get
            MachineTool3 = mvarMachineTool(3)
        End Get
        Set(ByVal value As String)
            mvarMachineTool(3) = value
        End Set
    End Property

    
    Public Property MachineTool2() As String
        Get
            MachineTool2 = mvarMachineTool(2)
        End Get
        Set(ByVal value As String)
            mvarMachineTool(2) = value
        End Set
    End Property

    
    Public Property MachineTool1() As String
        Get
            MachineTool1 = mvarMachineTool(1)
        End Get
        Set(ByVal value As String)
            mvarMachineTool(1) = value
        End Set
    End Property

    
    Public Property MachineOperation7() As String
        Get
            ' MachineOperationN shares element N with SetMachineOperation and GetMachineOperation.
            MachineOperation7 = mvarMachineOperation(7)
        End Get
        Set(ByVal value As String)
            mvarMachineOperation(7) = value
        End Set
    End Property

    
    Public Property MachineOperation6() As String
        Get
            MachineOperation6 = mvarMachineOperation(6)
        End Get
        Set(ByVal value As String)
            mvarMachineOperation(6) = value
        End Set
    End Property

    
    Public Property MachineOperation5() As String
        Get
            MachineOperation5 = mvarMachineOperation(5)
        End Get
        Set(ByVal value As String)
            mvarMachineOperation(5) = value
        End Set
    End Property

    
    Public Property MachineOperation4() As String
        Get
            MachineOperation4 = mvarMachineOperation(4)
        End Get
        Set(ByVal value As String)
            mvarMachineOperation(4) = value
        End Set
    End Property

    
    Public Property MachineOperation3() As String
        Get
            MachineOperation3 = mvarMachineOperation(3)
        End Get
        Set(ByVal value As String)
            mvarMachineOperation(3) = value
        End Set
    End Property

    
    Public Property MachineOperation2() As String
        Get
            MachineOperation2 = mvarMachineOperation(2)
        End Get
        Set(ByVal value As String)
            mvarMachineOperation(2) = value
        End Set
    End Property

    
    Public Property MachineOperation1() As String
        Get
            MachineOperation1 = mvarMachineOperation(1)
        End Get
        Set(ByVal value As String)
            mvarMachineOperation(1) = value
        End Set
    End Property

    
    Public Property MachineDia7() As String
        Get
            ' The step diameter here is text and is independent of the slot's Double Diameter
            ' property.
            MachineDia7 = mvarMachineDia(7)
        End Get
        Set(ByVal value As String)
            mvarMachineDia(7) = value
        End Set
    End Property

    
    Public Property MachineDia6() As String
        Get
            MachineDia6 = mvarMachineDia(6)
        End Get
        Set(ByVal value As String)
            mvarMachineDia(6) = value
        End Set
    End Property

    
    Public Property MachineDia5() As String
        Get
            MachineDia5 = mvarMachineDia(5)
        End Get
        Set(ByVal value As String)
            mvarMachineDia(5) = value
        End Set
    End Property

    
    Public Property MachineDia4() As String
        Get
            MachineDia4 = mvarMachineDia(4)
        End Get
        Set(ByVal value As String)
            mvarMachineDia(4) = value
        End Set
    End Property

    
    Public Property MachineDia3() As String
        Get
            MachineDia3 = mvarMachineDia(3)
        End Get
        Set(ByVal value As String)
            mvarMachineDia(3) = value
        End Set
    End Property

    
    Public Property MachineDia2() As String
        Get
            MachineDia2 = mvarMachineDia(2)
        End Get
        Set(ByVal value As String)
            mvarMachineDia(2) = value
        End Set
    End Property

    
    Public Property MachineDia1() As String
        Get
            MachineDia1 = mvarMachineDia(1)
        End Get
        Set(ByVal value As String)
            mvarMachineDia(1) = value
        End Set
    End Property

    
    Public Property MachineDepth7() As String
        Get
            ' The step depth here is text and is independent of the slot's Double Depth property.
            MachineDepth7 = mvarMachineDepth(7)
        End Get
        Set(ByVal value As String)
            mvarMachineDepth(7) = value
        End Set
    End Property

    
    Public Property MachineDepth6() As String
        Get
            MachineDepth6 = mvarMachineDepth(6)
        End Get
        Set(ByVal value As String)
            mvarMachineDepth(6) = value
        End Set
    End Property

    
    Public Property MachineDepth5() As String
        Get
            MachineDepth5 = mvarMachineDepth(5)
        End Get
        Set(ByVal value As String)
            mvarMachineDepth(5) = value
        End Set
    End Property

    
    Public Property MachineDepth4() As String
        Get
            MachineDepth4 = mvarMachineDepth(4)
        End Get
        Set(ByVal value As String)
            mvarMachineDepth(4) = value
        End Set
    End Property

    
    Public Property MachineDepth3() As String
        Get
            MachineDepth3 = mvarMachineDepth(3)
        End Get
        Set(ByVal value As String)
            mvarMachineDepth(3) = value
        End Set
    End Property

    
    Public Property MachineDepth2() As String
        Get
            MachineDepth2 = mvarMachineDepth(2)
        End Get
        Set(ByVal value As String)
            mvarMachineDepth(2) = value
        End Set
    End Property

    
    Public Property MachineDepth1() As String
        Get
            MachineDepth1 = mvarMachineDepth(1)
        End Get
        Set(ByVal value As String)
            mvarMachineDepth(1) = value
        End Set
    End Property

    
    Public Property Comments() As String
        Get
            ' Returns Nothing before the first assignment, because mvarComments has no
            ' initializer.
            Comments = mvarComments
        End Get
        Set(ByVal value As String)
            mvarComments = value
        End Set
    End Property
    
    ''' <summary>
    ''' Writes machineString at index vData. vData must be 0 to 7; any other value makes the array
    ''' access throw IndexOutOfRangeException, and nothing is stored. With no declared return type,
    ''' the function returns an Object that is always Nothing, so callers use it only for the write.
    ''' </summary>
    Public Function SetMachineOperation(ByVal vData As Short, ByVal machineString As String)

        'Store value
        mvarMachineOperation(vData) = machineString

    End Function

    
    ''' <summary>
    ''' Uses the same 0 to 7 range. For example, GetMachineOperation(2) returns what
    ''' MachineOperation2 or SetMachineOperation(2, ...) last stored, or Nothing if neither has run.
    ''' </summary>
    Public Function GetMachineOperation(ByVal vData As Short) As String

        GetMachineOperation = mvarMachineOperation(vData)
    End Function
    
    ''' <summary>
    ''' Same rule as SetMachineOperation, applied to the diameter array; index 0 here is unreachable
    ''' through the MachineDia properties.
    ''' </summary>
    Public Function SetMachineDia(ByVal vData As Short, ByVal machineString As String)

        'Store value
        mvarMachineDia(vData) = machineString

    End Function

    
    ''' <summary>
    ''' Returns the stored diameter text unchanged; an index outside 0 to 7 throws
    ''' IndexOutOfRangeException.
    ''' </summary>
    Public Function GetMachineDia(ByVal vData As Short) As String

        GetMachineDia = mvarMachineDia(vData)
    End Function
    
    ''' <summary>
    ''' Stores the depth text for step vData, which must be 0 to 7; it pairs with GetMachineDepth
    ''' and the MachineDepthN properties.
    ''' </summary>
    Public Function SetMachineDepth(ByVal vData As Short, ByVal machineString As String)

        'Store value
        mvarMachineDepth(vData) = machineString

    End Function

    
    ''' <summary>
    ''' Returns Nothing for a step whose depth was never written.
    ''' </summary>
    Public Function GetMachineDepth(ByVal vData As Short) As String

        GetMachineDepth = mvarMachineDepth(vData)
    End Function
    
    ''' <summary>
    ''' Stores the tool text for step vData, which must be 0 to 7.
    ''' </summary>
    Public Function SetMachineTool(ByVal vData As Short, ByVal machineString As String)

        'Store value
        mvarMachineTool(vData) = machineString

    End Function

    
    ''' <summary>
    ''' GetMachineTool(N) and MachineToolN return the same element for N from 1 to 7.
    ''' </summary>
    Public Function GetMachineTool(ByVal vData As Short) As String

        GetMachineTool = mvarMachineTool(vData)
    End Function
End Class

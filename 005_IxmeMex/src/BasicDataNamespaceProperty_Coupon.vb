''' <summary>
''' Plain data holders for O-ring grooves, undercuts and slots, for the machining steps of each, and
''' for O-ring grooves and undercuts tied to a cavity. They contain only auto-properties, with no
''' validation, defaults beyond the language's own, or call order. Records relate only through
''' matching index properties: each machining-info class and cavity class carries the same
''' OringIndex, UnderCutIndex or SlotIndex property as the matching feature class.
''' </summary>
Public Class OringGrooveProperty
    Public Property OringIndex As Long
    Public Property DashNumber As String
    ''' <summary>
    ''' O-ring and groove sizes are stored as String, unlike the Double sizes on UnderCutProperty
    ''' and SlotProperty, so any arithmetic on them needs the caller to parse them first.
    ''' </summary>
    Public Property OringInnerDia As String
    Public Property OringOuterDia As String
    Public Property OringWidth As String
    Public Property GrooveWidth As String

    Public Property GrooveLength As String
    Public Property GrooveRadius As String
    Public Property GrooveOuterDia As String
    Public Property IsCounterBore As Boolean
End Class
Public Class UnderCutProperty
    Public Property UnderCutIndex As Long
    Public Property UnderCutID As String 'UnderCut_ID'
    ''' <summary>
    ''' Diameter, depth, height, offset and angle are Double, which defaults to 0 when unset, so an
    ''' unset size cannot be told apart from a zero one.
    ''' </summary>
    Public Property UnderCutDiameter As Double
    Public Property UnderCutDepth As Double
    Public Property UnderCutHeight As Double
    Public Property UnderCutCenterOffset As Double
    Public Property UnderCutRotationAngle As Double

End Class
Public Class SlotProperty
    Public Property SlotIndex As Long
    Public Property SlotID As String '' SlotID'
    Public Property SlotDiameter As Double
    Public Property SlotDepth As Double
    Public Property SlotWidth As Double
    Public Property SlotRotationAngle As Double
End Class
Public Class SlotMachiningInfoProperty
    Public Property MachiningInfoID As Long
    ''' <summary>
    ''' Has the same SlotIndex property as SlotProperty, next to its own MachiningIndex and
    ''' MachiningInfoID.
    ''' </summary>
    Public Property SlotIndex As Long
    Public Property MachiningIndex As Integer
    Public Property MachiningOperation As String
    Public Property MachiningToolName As String
    ''' <summary>
    ''' Machining diameter and depth are strings here, as in the undercut and O-ring machining
    ''' classes.
    ''' </summary>
    Public Property MachiningDiameter As String
    Public Property MachiningDepth As String
End Class
Public Class UnderCutMachiningInfoProperty
    Public Property MachiningInfoID As Long
    Public Property UnderCutIndex As Long '' UnderCutIndex'
    Public Property MachiningIndex As Integer
    Public Property MachiningOperation As String
    Public Property MachiningToolName As String '' ToolName'
    Public Property MachiningDiameter As String
    Public Property MachiningDepth As String
End Class
Public Class OringMachiningInfoProperty
    Public Property MachiningInfoID As Long
    Public Property OringIndex As Long
    Public Property MachiningIndex As Integer
    Public Property MachiningOperation As String
    Public Property MachiningToolName As String
    Public Property MachiningDiameter As String
    Public Property MachiningDepth As String
End Class
Public Class CavityOringGrooveProperty
    Public Property CavityOringID As Long
    Public Property OringIndex As Long      ' Oring_Index '
    Public Property LibraryCode As Integer
    ''' <summary>
    ''' CavityIndex and FootprintIndex are strings, while LibraryCode is an Integer.
    ''' </summary>
    Public Property CavityIndex As String
    Public Property FootprintIndex As String

End Class
Public Class CavityUnderCutProperty
    Public Property CavityUnderCutID As Long
    Public Property UnderCutIndex As Long      ' UnderCutIndex '
    Public Property LibraryCode As Integer
    Public Property CavityIndex As String
    Public Property IsBuiltInUnderCut As Boolean
    Public Property FootprintIndex As String

End Class

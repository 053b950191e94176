''' <summary>
''' Plain holders for two cross-section side lengths and two machining allowance values.
''' </summary>
Public Class MaterialXSection
    Public Property Side1() As Double
    Public Property Side2() As Double
End Class

Public Class MachiningAllowance
    Public Property MachinigAllowance1() As Double
    Public Property MachinigAllowance2() As Double
End Class

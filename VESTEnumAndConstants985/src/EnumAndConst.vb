''' <summary>Constants the cavity dialogs share.</summary>
Public Class EnumAndConst
    ''' <summary>The background of a field that can't be edited, and of one that can.</summary>
    Public Shared ReadOnly DISABLEDCOLOR As Color = SystemColors.Control
    Public Shared ReadOnly ENABLEDCOLOR As Color = SystemColors.Window
End Class

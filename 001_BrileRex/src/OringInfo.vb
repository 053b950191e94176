' Holds an integer index, a DataTable and an OringGrooveProperty together.
Imports IxmeMex

Public Class OringInfo
    Public Property OringIndex As Integer
    Public Property MachiningInfo As DataTable
    Public Property oOringGrooveProperty As OringGrooveProperty
End Class

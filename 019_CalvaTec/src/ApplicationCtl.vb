''' <summary>
''' The discipline page: the designer part lays out the three radio buttons, with Hydraulic checked
''' at start.
''' </summary>
Public Class ApplicationCtl

End Class

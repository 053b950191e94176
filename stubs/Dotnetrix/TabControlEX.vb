' Stand-in for the Dotnetrix tab control library: plain WinForms tab control and tab page
' under the library's names, with the members 004 DrameTix sets.
Namespace Dotnetrix.Controls

    Public Class TabControlEX
        Inherits TabControl
    End Class

    Public Class TabPageEX
        Inherits TabPage
    End Class

End Namespace

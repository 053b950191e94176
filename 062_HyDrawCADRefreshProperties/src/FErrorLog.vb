''' <summary>
''' The modal log dialog that frmUpdateProperties creates up front and shows from its View Log
''' button.
''' </summary>
Public Class FErrorLog
    Inherits System.Windows.Forms.Form

    Public Sub New()
        Text = "Error Log"
    End Sub
End Class

''' <summary>
''' The log of an insert from a parts list: LogText gathers the messages of the run, and the window
''' shows them, read-only.
''' </summary>
Public Class Log
    Inherits Form

    Public Shared Property LogText As String = String.Empty
    Private ReadOnly TxtLog As New TextBox With {.Dock = DockStyle.Fill, .Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both}

    Public Sub New()
        Text = "Log"
        Controls.Add(TxtLog)
    End Sub

    Private Sub Log_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
        TxtLog.Text = LogText
    End Sub
End Class

''' <summary>
''' Shown when a drawing's connection lines carry no application version: the drawing was made by
''' an older HyDrawCAD and its data must be updated.
''' </summary>
Public Class FUpdateMessage
    Inherits System.Windows.Forms.Form

    Public Sub New()
        Text = "HyDrawCAD"
        FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Dim lblMessage As New System.Windows.Forms.Label With {.Dock = System.Windows.Forms.DockStyle.Fill, .Text = "This drawing was made with an older version of HyDrawCAD. Its connection data must be updated."}
        Dim btnOK As New System.Windows.Forms.Button With {.Text = "OK", .Dock = System.Windows.Forms.DockStyle.Bottom, .DialogResult = System.Windows.Forms.DialogResult.OK}
        Controls.Add(lblMessage)
        Controls.Add(btnOK)
        AcceptButton = btnOK
    End Sub
End Class

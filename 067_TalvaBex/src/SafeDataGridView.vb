Public Class SafeDataGridView
    Inherits DataGridView

    ''' <summary>
    ''' Any exception from the base grid's painting is caught here, so it never reaches the
    ''' caller.
    ''' </summary>
    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        Try
            MyBase.OnPaint(e)
        Catch ex As Exception
            e.Graphics.Clear(BackgroundColor)
            TextRenderer.DrawText(e.Graphics, ex.Message, Font, ClientRectangle, ForeColor)
        End Try
    End Sub
End Class

Namespace Global.HyDrawCAD_PropertyManager
''' <summary>
''' Behaves as a DataGridView except that exceptions thrown while painting are caught here.
''' </summary>
Public Class SafeDataGridView
    Inherits DataGridView

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        Try
            ' The Catch takes every exception type, so no painting failure propagates out of
            ' OnPaint.
            MyBase.OnPaint(e)
        Catch ex As Exception
            ' Suppress drawing errors and request a repaint
            Me.Invalidate()
        End Try
    End Sub
End Class
End Namespace

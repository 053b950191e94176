Namespace Global.HyDrawCAD_PropertyManager
''' <summary>
''' Behaves as a DataGridView except that exceptions thrown while painting are caught here.
''' </summary>
Public Class SafeDataGridView
    Inherits DataGridView

    Private repaintRequested As Boolean

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        Try
            ' The Catch takes every exception type, so no painting failure propagates out of
            ' OnPaint.
            MyBase.OnPaint(e)
            repaintRequested = False
        Catch ex As Exception
            ' Suppress drawing errors and request one repaint until a paint succeeds
            If Not repaintRequested Then
                repaintRequested = True
                Me.Invalidate()
            End If
        End Try
    End Sub
End Class
End Namespace

Imports Autodesk.AutoCAD.ApplicationServices

Partial Public Class LibraryExplorer
    Inherits System.Windows.Forms.UserControl


    Public Shared Sub SetResourceManager(oResourceManager As VestLocalization.ResManager)
        resManager = oResourceManager
    End Sub

    Private Sub UpdateExtendedStyles()
        ' Update the extended styles for the trees, based on the DoubleBuffered property.
        Dim exStyle As Int32 = 0
        If DoubleBuffered Then
            exStyle = exStyle Or &H4
        End If

        ' The bit is passed as both the mask (wParam) and the value (lParam), so only that bit
        ' changes. When DoubleBuffered is False nothing is sent, and the trees keep their current
        ' extended style.
        If exStyle <> 0 Then
            SendMessageA(TreeViewComponent.Handle, TVM_SETEXTENDEDSTYLE, New IntPtr(&H4), New IntPtr(exStyle))
            SendMessageA(TreeViewSubSystem.Handle, TVM_SETEXTENDEDSTYLE, New IntPtr(&H4), New IntPtr(exStyle))
        End If
    End Sub

    ''' <summary>
    ''' This runs each time the control's window is created, so the tree styles are reapplied after
    ''' the handles exist.
    ''' </summary>
    Protected Overrides Sub OnHandleCreated(ByVal e As EventArgs)
        MyBase.OnHandleCreated(e)
        UpdateExtendedStyles()
    End Sub

End Class

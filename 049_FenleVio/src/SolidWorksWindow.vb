''' <summary>
''' Lets a raw window handle serve as an owner window for Windows Forms.
''' </summary>
Public Class SolidWorksWindow
    Implements System.Windows.Forms.IWin32Window
    Private m_hWnd As Long

    Public Sub New(ByVal hWnd As Long)
        ' Also copies the handle into swAppFrameHwnd, which is declared outside this class.
        swAppFrameHwnd = New IntPtr(hWnd)
        m_hWnd = hWnd
    End Sub

    Public ReadOnly Property Handle() As IntPtr Implements _
             System.Windows.Forms.IWin32Window.Handle
        Get
            Return New IntPtr(m_hWnd)
        End Get
    End Property
End Class

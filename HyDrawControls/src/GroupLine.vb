''' <summary>
''' A labelled separator: the caption, then a line from its end to the right edge of the control.
''' </summary>
Public Class GroupLine
    Inherits UserControl

    ''' <summary>
    ''' The line is drawn in this color, and TextColor paints the caption.
    ''' </summary>
    Private mLineColor As Color = Color.DarkGray
    Private mTextColor As Color = SystemColors.ActiveCaptionText

    Public Sub New()
        ' Double buffering avoids flicker. ResizeRedraw is needed because the line runs to the
        ' current Width, so every resize must repaint.
        SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw Or ControlStyles.UserPaint Or ControlStyles.SupportsTransparentBackColor, True)
    End Sub

    ''' <summary>The text shown before the line; the same as Text.</summary>
    Public Property Caption As String
        Get
            Return MyBase.Text
        End Get
        Set(value As String)
            MyBase.Text = value
        End Set
    End Property

    <System.ComponentModel.Browsable(True), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Visible)>
    Public Overrides Property Text As String
        Get
            Return MyBase.Text
        End Get
        Set(value As String)
            MyBase.Text = value
            ' Every visible setting calls Invalidate so the next paint shows the new value.
            Invalidate()
        End Set
    End Property

    Public Property LineColor As Color
        Get
            Return mLineColor
        End Get
        Set(value As Color)
            mLineColor = value
            Invalidate()
        End Set
    End Property

    Public Property TextColor As Color
        Get
            Return mTextColor
        End Get
        Set(value As Color)
            mTextColor = value
            Invalidate()
        End Set
    End Property

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e)
        ' The caption is measured even when empty, because its height also feeds the line's
        ' vertical position.
        Dim textSize As Size = TextRenderer.MeasureText(e.Graphics, Caption, Font)
        Dim lineStart As Integer = 0
        If Not String.IsNullOrEmpty(Caption) Then
            TextRenderer.DrawText(e.Graphics, Caption, Font, New Point(0, 0), mTextColor)
            ' The line starts 2 pixels after the caption. With no caption it starts at the left
            ' edge.
            lineStart = textSize.Width + 2
        End If
        ' The line sits midway down the taller of the text and the font height. For example, a
        ' font height of 13 gives y = 6.
        Dim y As Integer = Math.Max(textSize.Height, Font.Height) \ 2
        Using pen As New Pen(mLineColor)
            ' The line ends at Width - 1, the last visible pixel column.
            e.Graphics.DrawLine(pen, lineStart, y, Width - 1, y)
        End Using
    End Sub

End Class

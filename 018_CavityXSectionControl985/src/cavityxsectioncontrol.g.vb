' What WPF's build makes of cavityxsectioncontrol.xaml (the control's content: one Canvas named
' drawingSurface), written out, as the XAML can't be compiled without WPF's build tasks.
Partial Public Class CavityXSectionControl
    Friend WithEvents drawingSurface As System.Windows.Controls.Canvas

    Public Sub InitializeComponent()
        drawingSurface = New System.Windows.Controls.Canvas With {.Name = "drawingSurface"}
        Me.Content = drawingSurface
    End Sub
End Class

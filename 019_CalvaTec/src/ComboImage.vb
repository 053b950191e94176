Friend Class ComboImage
    Public Property Text As String
    Public Property Image As Image

    ''' <summary>
    ''' Both shorter constructors chain to the two-argument one and leave any omitted text or image
    ''' as Nothing.
    ''' </summary>
    Public Sub New()
        Me.New(Nothing, Nothing)
    End Sub

    Public Sub New(Text As String)
        Me.New(Text, Nothing)
    End Sub

    Public Sub New(ByVal Text As String, ByVal Image As Image)
        Me.Text = Text
        Me.Image = Image
    End Sub

End Class

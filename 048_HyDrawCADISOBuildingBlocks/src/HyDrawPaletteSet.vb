Imports Autodesk.AutoCAD.Windows

''' <summary>
''' The palette set of the ISO building blocks, as the other parts hold their own (009, 011, 013):
''' a PaletteSet made from the command's name and Guid, with the DisplayPalette flag that
''' VESTCommands sets when the palette is shown again.
''' </summary>
Public Class HyDrawPaletteSet
    Inherits PaletteSet

    Private display As String = True
    Public Sub New(ByVal CommandName As String, ByVal CommandGuid As System.Guid)
        MyBase.New(CommandName, CommandGuid)
    End Sub
    Public Property DisplayPalette As String
        Get
            Return display
        End Get
        Set(ByVal value As String)
            display = value
        End Set
    End Property
End Class

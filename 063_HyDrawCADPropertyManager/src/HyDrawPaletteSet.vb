Imports Autodesk.AutoCAD.Windows

Namespace Global.HyDrawCAD_PropertyManager

''' <summary>
''' The property manager's palette set, as the other palette parts (009, 011, 013, 036) hold their
''' own: a PaletteSet made from its name, command and Guid, with the DisplayPalette text ("True" or
''' "False") that records whether the user keeps it shown.
''' </summary>
Public Class HyDrawPaletteSet
    Inherits PaletteSet

    Private display As String = True

    Public Sub New(ByVal name As String, ByVal CommandName As String, ByVal CommandGuid As System.Guid)
        MyBase.New(name, CommandName, CommandGuid)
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
End Namespace

Namespace Global.HyDrawCAD_BuildSymbol

    ''' <summary>
    ''' Starts symbol building from the library editor: it shows the ISO building-blocks palette
    ''' (048), whose blocks the user places to build the symbol.
    ''' </summary>
    Public Class CBuildSymbol
        Public Sub BuildSymbol()
            HyDrawCAD_ISOBuildingBlocks.VESTCommands.LoadISOBuildingBlocks()
        End Sub
    End Class

End Namespace

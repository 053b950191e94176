Imports System.Runtime.InteropServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Windows.Data
Imports System.Windows.Forms
Imports HyDrawCAD.Common
Imports Autodesk.AutoCAD.Internal
Imports HyDrawCAD.SymbolEditor
Imports HyDrawCAD.DataInterface
Imports HyDrawCAD.AddSymbol
Imports HyDrawCAD.Properties
Imports HyDrawCAD.Connections
Imports HyDrawControls
Imports JalmeLia.PaletteSetWithCloseEvent
Imports Autodesk.AutoCAD.Windows

Public Class HyDrawPaletteSet : Inherits PaletteSetWithCloseEvent
    
    ''' <summary>
    ''' Assigning the Boolean True to a String stores the text "True"; DisplayPalette keeps this
    ''' text form.
    ''' </summary>
    Dim display As String = True
    Public Sub New(ByVal name As String, ByVal CommandName As String, ByVal CommandGuid As Guid)
        MyBase.New(name, CommandName, CommandGuid)

    End Sub
    ''' <summary>
    ''' Replaces the base behaviour rather than calling it, so this class does not raise
    ''' PaletteSetClosed; it only records the hidden state.
    ''' </summary>
    Protected Overrides Sub OnPaletteSetClosed()
        ' With no active document, the flag keeps its previous value.
        If Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument IsNot Nothing Then
            DisplayPalette = False
        End If
    End Sub
    Public Property DisplayPalette As String
        Get
            Return display
        End Get
        Set(value As String)
            display = value
        End Set
    End Property
End Class

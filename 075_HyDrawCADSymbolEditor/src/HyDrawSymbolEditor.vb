Imports Autodesk.AutoCAD.Windows
Imports HyDrawCAD2024_Utility

''' <summary>
''' The symbol editor's main class: the palette that shows the SymbolEditorRibbon strip (the file
''' being edited or built, the mode and the drawing unit) while a symbol, port or subsystem is open
''' for editing, with the string table and the drawing settings the strip reads. The library
''' explorer hides it when an edit is saved or discarded.
''' </summary>
Public Class HyDrawSymbolEditor
    ''' <summary>
    ''' Made by the strip on first use when still Nothing.
    ''' </summary>
    Public Shared resManager As VestLocalization.ResManager
    ''' <summary>
    ''' The active drawing's settings, read again each time the strip is shown; the strip takes the
    ''' unit from DrawingUnit.
    ''' </summary>
    Public Shared DrgSettings As Settings
    Private Shared SymbolEditorPaletteSet As PaletteSet
    Private Shared EditorRibbon As SymbolEditorRibbon

    ''' <summary>
    ''' Shows the strip for the file being edited. EditMode is the edit mode's number as text ("1"
    ''' edit master, "2" add master, "3" edit symbol, "4" build symbol), LibraryType is SYMBOL, PORT
    ''' or SUBSYSTEM and BlockCount the number of nested blocks open.
    ''' </summary>
    Public Shared Sub PalleteShow(ByVal FileName As String, ByVal EditMode As String, ByVal LibraryType As String, ByVal BlockCount As Integer)
        DrgSettings = CUtility.ReadData(Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument)
        If SymbolEditorPaletteSet Is Nothing Then
            EditorRibbon = New SymbolEditorRibbon(FileName, EditMode, LibraryType, BlockCount)
            SymbolEditorPaletteSet = New PaletteSet("Symbol Editor")
            SymbolEditorPaletteSet.Add("Symbol Editor", EditorRibbon)
        Else
            EditorRibbon.UpdateFileName(FileName, EditMode, LibraryType, BlockCount)
        End If
        SymbolEditorPaletteSet.Visible = True
    End Sub

    Public Shared Sub PalleteHide()
        If SymbolEditorPaletteSet IsNot Nothing Then
            If SymbolEditorPaletteSet.Visible = True Then
                SymbolEditorPaletteSet.Visible = False
            End If
        End If
    End Sub
End Class

Imports System.IO
Imports HyDrawCAD2024_Utility

Public Class SymbolEditorRibbon

    Private Declare Auto Function FindWindow Lib "user32.dll" (ByVal lpClassName As String,
                              ByVal lpWindowName As String) As IntPtr

    ''' <summary>
    ''' Full path of the file being edited; the menu handlers use it, while the label shows only the
    ''' name without extension.
    ''' </summary>
    Dim CompleteFileName As String = ""
    ''' <summary>
    ''' The mode code ("1" to "4") that sets the label text and, for "1", enables the right-click
    ''' menu.
    ''' </summary>
    Dim EditingMode As String = ""

    Public Sub New(ByVal FileName As String, ByVal EditMode As String, LibraryType As String, BlockCount As Integer)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        EditingMode = EditMode
        CompleteFileName = FileName
        Dim NameOnly As String = Path.GetFileNameWithoutExtension(CompleteFileName)
        EditText(NameOnly, EditMode, LibraryType, BlockCount)

        ' This runs after EditText, which creates resManager if it is still Nothing, so the menu
        ' items can be localized here.
        HyDrawSymbolEditor.resManager.UpdateContexControls(ContextMenuStrip1)
        ' Add any initialization after the InitializeComponent() call.
    End Sub

    ''' <summary>
    ''' Only Inches gives the inches text; any other drawing unit falls through to the millimeters
    ''' text.
    ''' </summary>
    Private Function GetUnit() As String
        If HyDrawSymbolEditor.DrgSettings.DrawingUnit = HyDrawCAD2024_Utility.Settings.EnumUnitType.Inches Then Return HyDrawSymbolEditor.resManager.GetString("UnitInches")
        Return HyDrawSymbolEditor.resManager.GetString("UnitMillimeters")
    End Function

    ''' <summary>
    ''' Lets an existing ribbon show a new file or mode: it stores the path and mode for the menu,
    ''' then rebuilds the label without re-localizing the menu.
    ''' </summary>
    Public Sub UpdateFileName(ByVal FileName As String, ByVal EditMode As String, LibraryType As String, BlockCount As Integer)
        CompleteFileName = FileName
        EditingMode = EditMode
        Dim NameOnly As String = Path.GetFileNameWithoutExtension(CompleteFileName)
        EditText(NameOnly, EditMode, LibraryType, BlockCount)
    End Sub

    ''' <summary>
    ''' Mode "1" is a master edit, "3" a plain edit, "2" building new, and "4" always shows building
    ''' a new symbol. Library type is compared case-insensitively, and anything other than SUBSYSTEM
    ''' or PORT is treated as a symbol. Any other mode leaves the label text unchanged.
    ''' </summary>
    Private Sub EditText(ByVal FileName As String, ByVal EditMode As String, LibraryTpe As String, BlockCount As Integer)
        If HyDrawSymbolEditor.resManager Is Nothing Then HyDrawSymbolEditor.resManager = New VestLocalization.ResManager
        If EditMode = "1" Then

            If LibraryTpe.ToUpperInvariant.Equals("SUBSYSTEM") Then
                ' More than one block marks a nested subsystem: a count of 2 picks the nested
                ' text, while 1 or 0 picks the plain one.
                If BlockCount > 1 Then
                    LblLabel.Text = HyDrawSymbolEditor.resManager.GetString("EditMasterSubsystemNestedSubsystem") & "    " & GetUnit()
                Else
                    LblLabel.Text = HyDrawSymbolEditor.resManager.GetString("EditMasterSubsystem") & "     " & GetUnit()
                End If
            ElseIf LibraryTpe.ToUpperInvariant.Equals("PORT") Then
                LblLabel.Text = HyDrawSymbolEditor.resManager.GetString("EditMasterPortSymbol") & "     " & GetUnit()

            Else
                LblLabel.Text = HyDrawSymbolEditor.resManager.GetString("EditMasterSymbol") & "     " & GetUnit()
            End If

        ElseIf EditMode = "3" Then

            If LibraryTpe.ToUpperInvariant.Equals("SUBSYSTEM") Then
                If BlockCount > 1 Then
                    LblLabel.Text = HyDrawSymbolEditor.resManager.GetString("EditNestedSubsystem") & "    " & GetUnit()
                Else
                    LblLabel.Text = HyDrawSymbolEditor.resManager.GetString("EditSubsystem") & "    " & GetUnit()
                End If

            ElseIf LibraryTpe.ToUpperInvariant.Equals("PORT") Then
                LblLabel.Text = HyDrawSymbolEditor.resManager.GetString("EditPort") & "     " & GetUnit()
            Else
                LblLabel.Text = HyDrawSymbolEditor.resManager.GetString("EditSymbol") & "     " & GetUnit()
            End If

        ElseIf EditMode = "2" Then

            ' Building a new subsystem or port shows no drawing unit; only a new symbol adds one.
            If LibraryTpe.ToUpperInvariant.Equals("SUBSYSTEM") Then
                LblLabel.Text = HyDrawSymbolEditor.resManager.GetString("BuildNewSubsystem")

            ElseIf LibraryTpe.ToUpperInvariant.Equals("PORT") Then
                LblLabel.Text = HyDrawSymbolEditor.resManager.GetString("BuildNewPort")

            Else
                LblLabel.Text = HyDrawSymbolEditor.resManager.GetString("BuildNewSymbol") & "      " & GetUnit()
            End If


        ElseIf EditMode = "4" Then
            LblLabel.Text = HyDrawSymbolEditor.resManager.GetString("BuildNewSymbol") & "      " & GetUnit()
        End If
    End Sub


    ''' <summary>
    ''' Picks the label's menu on each right mouse-up: only mode "1" gets the copy and
    ''' show-in-folder items, and other modes get an empty strip.
    ''' </summary>
    Private Sub LblLabel_MouseUp(sender As Object, e As MouseEventArgs) _
                                Handles LblLabel.MouseUp
        If e.Button = MouseButtons.Right Then
            If EditingMode = "1" Then
                LblLabel.ContextMenuStrip = ContextMenuStrip1
            Else
                Dim OldStrip As ContextMenuStrip = LblLabel.ContextMenuStrip
                LblLabel.ContextMenuStrip = New ContextMenuStrip
                If OldStrip IsNot Nothing AndAlso OldStrip IsNot ContextMenuStrip1 Then OldStrip.Dispose()
            End If
        End If
    End Sub

    Private Sub tsbFullLoc_Click(sender As Object, e As EventArgs) Handles tsbFullLoc.Click
        ' Copies the full path, extension included, as text.
        System.Windows.Clipboard.SetData("Text", CompleteFileName)
    End Sub

    Private Sub tsbOpenLoc_Click(sender As Object, e As EventArgs) Handles tsbOpenLoc.Click
        ' The quotes around the path keep paths with spaces intact, so Explorer opens the
        ' containing folder with the file selected.
        Shell("explorer /select,""" & CompleteFileName & """", AppWinStyle.NormalFocus)
    End Sub
End Class

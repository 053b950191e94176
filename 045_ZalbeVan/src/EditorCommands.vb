Imports System.Windows.Forms
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices

''' <summary>
''' The starts of the library editor's forms, which the program that opened them (not in the repo) gave: each
''' command opens its form as CreateImage opens FRmCreateImage. The master-symbol and port-symbol editors first
''' ask for the library drawing to edit; its preview is the .gif the library keeps for it (..\Xdwg\N.dwg gives
''' ..\Xgif\N.gif).
''' </summary>
Public Class EditorCommands

    ''' <summary>Sets the drawing typed at the prompt and its preview as the ones to edit; False when cancelled.</summary>
    Private Shared Function AskLibraryDrawing() As Boolean
        Dim oResult As PromptResult = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor.GetString(New PromptStringOptions(vbLf & "Library drawing: ") With {.AllowSpaces = True})
        If oResult.Status <> PromptStatus.OK Then Return False
        MModifySymbol.mvrDwgPath = oResult.StringResult
        MModifySymbol.mvrrGIFPath = oResult.StringResult.Replace("dwg", "gif")
        Return True
    End Function

    ''' <summary>Shows the form. Mono's grid in EditOnEnter mode keeps the first row's cell in its editing box and, when
    ''' the next row is added, puts that box's old (empty) text back: the form lists its ports with the grid's editing
    ''' off, then editing goes on as designed.</summary>
    Private Shared Sub ShowListingPorts(ByVal oForm As Form, ByVal Ports As DataGridView)
        If oForm Is Nothing Then Return
        Ports.EditMode = DataGridViewEditMode.EditProgrammatically
        Autodesk.AutoCAD.ApplicationServices.Application.ShowModelessDialog(oForm)
        Ports.EditMode = DataGridViewEditMode.EditOnEnter
    End Sub

    <CommandMethod("ModifyMasterSymbol")>
    Public Shared Sub ModifyMasterSymbol()
        If Not AskLibraryDrawing() Then Return
        FModifyMaster.SetResourceManager(New VestLocalization.ResManager)
        Dim oForm As FModifyMaster = FModifyMaster.GetInstance()
        ShowListingPorts(oForm, oForm?.DataGridViewPorts)
    End Sub

    <CommandMethod("ModifyMasterSubSystem")>
    Public Shared Sub ModifyMasterSubSystem()
        If Not AskLibraryDrawing() Then Return
        FModifyMasterSubSys.SetResourceManager(New VestLocalization.ResManager)
        Dim oForm As FModifyMasterSubSys = FModifyMasterSubSys.GetInstance()
        ShowListingPorts(oForm, oForm?.DataGridViewPorts)
    End Sub

    ''' <summary>The port names of the open drawing's PORT references (the edit mode of LibraryEditPort).</summary>
    <CommandMethod("LibraryEditPort")>
    Public Shared Sub EditLibraryPorts()
        Dim oForm As LibraryEditPort = LibraryEditPort.GetInstance(True, Nothing)
        ShowListingPorts(oForm, oForm?.DGVPorts)
    End Sub

    ''' <summary>ExternalPort's edit of a port symbol of the library (FModifyPort), behind its licence check.</summary>
    <CommandMethod("EditPortSymbol")>
    Public Shared Sub EditPortSymbol()
        If AskLibraryDrawing() Then Call New ExternalPort().EditPortSymbol(MModifySymbol.mvrrGIFPath, MModifySymbol.mvrDwgPath)
    End Sub
End Class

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

Partial Friend Class FAddSymbol

    ''' <summary>Starts on the first symbol type, with the component type asked only for components.</summary>
    Private Sub FAddSymbol_Load(ByVal sender As Object, ByVal e As EventArgs)
        If ComboSymbolType.Items.Count > 0 Then ComboSymbolType.SelectedIndex = 0
        ComboSymbolType_SelectedIndexChanged(ComboSymbolType, EventArgs.Empty)
    End Sub

    Private Sub ComboSymbolType_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        ComboCompType.Enabled = Not SubSystem
        chkStackable.Enabled = Not SubSystem
    End Sub

    Private Sub cmdOk_Click(ByVal sender As Object, ByVal e As EventArgs)
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

End Class

Partial Class FModifyMaster

    ''' <summary>
    ''' Saves the edited symbol drawing over the library drawing (MModifySymbol.mvrDwgPath), makes
    ''' its preview anew and closes the dialog. The symbol document is let go before it closes, so
    ''' its close does not run this form's close handlers on it a second time.
    ''' </summary>
    Private Sub cmdSave_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSave.Click
        Dim oSymbolDoc As Document = acDoc
        acDoc = Nothing
        If oSymbolDoc IsNot Nothing Then
            If oSymbolDoc.CommandInProgress = "" Then
                oSymbolDoc.CloseAndSave(mvrDwgPath)
            Else
                Using oSymbolDoc.LockDocument()
                    oSymbolDoc.Database.SaveAs(mvrDwgPath, Autodesk.AutoCAD.DatabaseServices.DwgVersion.Current)
                End Using
                oSymbolDoc.SendStringToExecute(Chr(3) & Chr(3), True, False, False)
                oSymbolDoc.SendStringToExecute("_CLOSE ", True, False, False)
            End If
        End If
        Try
            SaveImage()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        End Try
        acDoc = Nothing
        Me.Close()
    End Sub

    ''' <summary>Fills listProps with the display names (column 2 of the display-property table).</summary>
    Private Sub LocadDisplayProperty()
        Dim oExtPort As New TalvaBex.ExternalPortData
        oDisplayPropTable = oExtPort.GetDisplayProperties
        oExtPort.Dispose()
        For nRowIndex As Integer = 0 To oDisplayPropTable.Rows.Count - 1
            listProps.Items.Add(oDisplayPropTable.Rows(nRowIndex).Item(2))
        Next
    End Sub

End Class

Partial Class FModifyMasterSubSys

    ''' <summary>
    ''' Saves the edited symbol drawing over the library drawing (MModifySymbol.mvrDwgPath), makes
    ''' its preview anew and closes the dialog. The symbol document is let go before it closes, so
    ''' its close does not run this form's close handlers on it a second time.
    ''' </summary>
    Private Sub cmdSave_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSave.Click
        Dim oSymbolDoc As Document = acDoc
        acDoc = Nothing
        If oSymbolDoc IsNot Nothing Then
            If oSymbolDoc.CommandInProgress = "" Then
                oSymbolDoc.CloseAndSave(mvrDwgPath)
            Else
                Using oSymbolDoc.LockDocument()
                    oSymbolDoc.Database.SaveAs(mvrDwgPath, Autodesk.AutoCAD.DatabaseServices.DwgVersion.Current)
                End Using
                oSymbolDoc.SendStringToExecute(Chr(3) & Chr(3), True, False, False)
                oSymbolDoc.SendStringToExecute("_CLOSE ", True, False, False)
            End If
        End If
        Try
            SaveImage()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        End Try
        acDoc = Nothing
        Me.Close()
    End Sub

    ''' <summary>Fills listProps with the display names (column 2 of the display-property table).</summary>
    Private Sub LocadDisplayProperty()
        Dim oExtPort As New TalvaBex.ExternalPortData
        oDisplayPropTable = oExtPort.GetDisplayProperties
        oExtPort.Dispose()
        For nRowIndex As Integer = 0 To oDisplayPropTable.Rows.Count - 1
            listProps.Items.Add(oDisplayPropTable.Rows(nRowIndex).Item(2))
        Next
    End Sub

End Class

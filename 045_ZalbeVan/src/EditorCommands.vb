Imports System.Windows.Forms
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime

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

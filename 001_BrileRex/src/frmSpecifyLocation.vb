Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports VESTCavityStructure985
Imports VestLocalization
Imports FenleVio

''' <summary>
''' Specify Location: after a cavity is chosen in the insert dialog, the face and the point where it
''' goes are picked in the part. OK hands them to mdlInsertCavity (oFaceToInsert, oPointToInsert)
''' and lets the insert dialog place the cavity (InsertSelectedCavity).
''' </summary>
Public Class frmSpecifyLocation
    Inherits System.Windows.Forms.Form

    ''' <summary>A child cavity's original X and Y dimensions in a mirrored footprint.</summary>
    Public Class CavityLocation
        Public Xdim As String
        Public Ydim As String
    End Class

    ''' <summary>What the mirror-copy dialog decided for a mirrored footprint.</summary>
    Public Class MirrorFootprintInfo
        Public oCounterBoreColl As CCavityStructs
        Public IsThroughCntboreChecked As Boolean
        Public IsDrillFromBothEnds As Boolean
        Public DgvOringRowCollection As IEnumerable(Of DataGridViewRow)
        Public ChildCavityLocationMap As Dictionary(Of String, CavityLocation)
        Public AssemblyEnvelopeDimensions As String
        Public ThroughBoltHoleColl As List(Of CCavityStructure)
    End Class

    Private Shared myInstance As frmSpecifyLocation
    Private Shared resManager As ResManager
    Private swApp As SldWorks
    Private partDoc As ModelDoc2
    Private lengthUnit As swLengthUnit_e
    Private oCavityStruct As CCavityStructure
    Private oCavityStructs As CCavityStructs
    Private oInsertForm As frmInsertCavity
    Private strCommand As String = ""

    Public cavity As VelviNex.Cavity
    Public MirrorFootprintCall As Boolean
    Public oMirrorFootprintInfo As MirrorFootprintInfo

    Friend WithEvents lblPrompt As Label
    Friend WithEvents cmdOK As Button
    Friend WithEvents cmdCancel As Button

    Public Sub New(ByVal value As SldWorks, ByVal oDocument As ModelDoc2, ByVal nLengthUnit As swLengthUnit_e,
                   ByVal oStruct As CCavityStructure, ByVal oStructs As CCavityStructs,
                   ByVal oParentFeature As Feature, ByVal oParentCavity As Object, ByVal oParentForm As frmInsertCavity)
        swApp = value
        partDoc = oDocument
        lengthUnit = nLengthUnit
        oCavityStruct = oStruct
        oCavityStructs = oStructs
        oInsertForm = oParentForm
        lblPrompt = New Label With {.Name = "lblPrompt", .Text = "Select the face and the point for the cavity.", .Location = New Point(12, 12), .AutoSize = True}
        cmdOK = New Button With {.Name = "cmdOK", .Text = "OK", .Location = New Point(12, 40)}
        cmdCancel = New Button With {.Name = "cmdCancel", .Text = "Cancel", .Location = New Point(100, 40)}
        Controls.AddRange(New Control() {lblPrompt, cmdOK, cmdCancel})
        Text = "Specify Location"
        ClientSize = New Size(280, 75)
        FormBorderStyle = FormBorderStyle.FixedDialog
    End Sub

    Public Shared Sub SetResourceManager(ByVal oResManager As ResManager)
        resManager = oResManager
    End Sub

    Public Shared Function GetInstance(ByVal value As SldWorks, ByVal oDocument As ModelDoc2, ByVal nLengthUnit As swLengthUnit_e,
                                       ByVal oStruct As CCavityStructure, ByVal oStructs As CCavityStructs,
                                       ByVal oParentFeature As Feature, ByVal oParentCavity As Object, ByVal oParentForm As frmInsertCavity) As frmSpecifyLocation
        If myInstance Is Nothing OrElse myInstance.IsDisposed Then
            myInstance = New frmSpecifyLocation(value, oDocument, nLengthUnit, oStruct, oStructs, oParentFeature, oParentCavity, oParentForm)
        End If
        Return myInstance
    End Function

    Public Sub showForm(ByVal oOwner As IWin32Window)
        Show(If(oOwner, New SolidWorksWindow(CLng(swApp.Frame.GetHWnd()))))
    End Sub

    ''' <summary>Starts picking: only faces can be selected until the form closes.</summary>
    Public Sub SelectFace(ByVal strCommandName As String)
        strCommand = strCommandName
        partDoc.ClearSelection2(True)
        swApp.SetSelectionFilter(swSelectType_e.swSelFACES, True)
        swApp.SetApplySelectionFilter(True)
    End Sub

    ''' <summary>Takes the picked face and point; False when either is missing.</summary>
    Public Function TakeLocation() As Boolean
        Dim oSelMgr As SelectionMgr = partDoc.SelectionManager
        For i As Integer = 1 To oSelMgr.GetSelectedObjectCount2(-1)
            If TypeOf oSelMgr.GetSelectedObject6(i, -1) Is Face2 Then
                mdlInsertCavity.oFaceToInsert = oSelMgr.GetSelectedObject6(i, -1)
                mdlInsertCavity.oPointToInsert = oSelMgr.GetSelectionPoint2(i, -1)
                Return mdlInsertCavity.oPointToInsert IsNot Nothing
            End If
        Next
        Return False
    End Function

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        If Not TakeLocation() Then
            MsgBox(resManager.GetString("NoPointSelected"), MsgBoxStyle.Information, "MDTools")
            Exit Sub
        End If
        Close()
        If oInsertForm IsNot Nothing Then oInsertForm.InsertSelectedCavity(strCommand = "InsertfromSchematic")
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click
        Close()
    End Sub

    Private Sub frmSpecifyLocation_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        swApp.SetApplySelectionFilter(False)
        myInstance = Nothing
    End Sub
End Class

Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports FenleVio

''' <summary>
''' Copy Cavity: the cavity to copy is handed in (or picked), then the face and the point where the
''' copy goes are picked in the part; OK makes the copy with CavityByRevolution.CreateCopyofCavity
''' under the component ID typed in txtComponentID. One instance at a time.
''' </summary>
Public Class frmCopyCavity
    Inherits System.Windows.Forms.Form

    Private Shared myInstance As frmCopyCavity
    Protected swApp As SldWorks
    Protected partDoc As ModelDoc2
    Protected lengthUnit As swLengthUnit_e
    ''' <summary>True for Cut and Paste: the source cavity is removed once copied.</summary>
    Protected bCutCavity As Boolean

    Public oCav As Feature
    Public ShowAtMouseLocation As Boolean
    Public XLoc As Integer
    Public YLoc As Integer

    Friend WithEvents lblCavity As Label
    Friend WithEvents txtCavity As TextBox
    Friend WithEvents lblComponentID As Label
    Friend WithEvents txtComponentID As TextBox
    Friend WithEvents cmdOK As Button
    Friend WithEvents cmdCancel As Button

    Protected Sub New(ByVal value As SldWorks, ByVal oDocument As ModelDoc2, ByVal nLengthUnit As swLengthUnit_e)
        swApp = value
        partDoc = oDocument
        lengthUnit = nLengthUnit
        lblCavity = New Label With {.Name = "lblCavity", .Text = "Cavity", .Location = New Point(12, 15), .AutoSize = True}
        txtCavity = New TextBox With {.Name = "txtCavity", .Location = New Point(110, 12), .Width = 160, .ReadOnly = True}
        lblComponentID = New Label With {.Name = "lblComponentID", .Text = "Component ID", .Location = New Point(12, 45), .AutoSize = True}
        txtComponentID = New TextBox With {.Name = "txtComponentID", .Location = New Point(110, 42), .Width = 160}
        cmdOK = New Button With {.Name = "cmdOK", .Text = "OK", .Location = New Point(110, 75)}
        cmdCancel = New Button With {.Name = "cmdCancel", .Text = "Cancel", .Location = New Point(195, 75), .DialogResult = DialogResult.Cancel}
        Controls.AddRange(New Control() {lblCavity, txtCavity, lblComponentID, txtComponentID, cmdOK, cmdCancel})
        Text = "Copy Cavity"
        ClientSize = New Size(285, 110)
        FormBorderStyle = FormBorderStyle.FixedDialog
        AcceptButton = cmdOK
        CancelButton = cmdCancel
    End Sub

    Public Shared Function GetInstance(ByVal value As SldWorks, ByVal oDocument As ModelDoc2, ByVal nLengthUnit As swLengthUnit_e) As frmCopyCavity
        If myInstance Is Nothing OrElse myInstance.IsDisposed Then myInstance = New frmCopyCavity(value, oDocument, nLengthUnit)
        Return myInstance
    End Function

    ''' <summary>Shown modeless over SolidWorks, at the mouse position when asked.</summary>
    Public Sub ShowForm()
        If ShowAtMouseLocation Then
            StartPosition = FormStartPosition.Manual
            Location = New Point(XLoc, YLoc)
        End If
        Show(New SolidWorksWindow(CLng(swApp.Frame.GetHWnd())))
    End Sub

    ''' <summary>Takes the cavity to copy: the one given, else the first selected feature.</summary>
    Public Sub ProcessSelectedCavity(Optional ByVal SelectedCav As Feature = Nothing)
        If SelectedCav IsNot Nothing Then oCav = SelectedCav
        If oCav Is Nothing Then oCav = TryCast(CType(partDoc.SelectionManager, SelectionMgr).GetSelectedObject6(1, -1), Feature)
        If oCav IsNot Nothing Then txtCavity.Text = oCav.Name
    End Sub

    ''' <summary>
    ''' Copies oCav to the face selected in the part at the selection point. Returns False when no
    ''' cavity, face or point is there.
    ''' </summary>
    Public Function PlaceCavity() As Boolean
        Dim oSelMgr As SelectionMgr = partDoc.SelectionManager
        Dim oFace As Face2 = Nothing
        Dim oPoint As MathPoint = Nothing
        For i As Integer = 1 To oSelMgr.GetSelectedObjectCount2(-1)
            If TypeOf oSelMgr.GetSelectedObject6(i, -1) Is Face2 Then
                oFace = oSelMgr.GetSelectedObject6(i, -1)
                oPoint = oSelMgr.GetSelectionPoint2(i, -1)
            End If
        Next
        If oCav Is Nothing OrElse oFace Is Nothing OrElse oPoint Is Nothing Then Return False
        Dim oCavity As New CavityByRevolution(swApp, partDoc, lengthUnit)
        ' CreateCopyofCavity gives no result (its value stays False); its own messages tell a failure.
        oCavity.CreateCopyofCavity(oFace, oPoint, oCav, Trim(txtComponentID.Text), bCutCavity)
        Return True
    End Function

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        If PlaceCavity() Then
            Close()
        Else
            MsgBox("Select the cavity, then the face and point where it goes.", MsgBoxStyle.Information, "MDTools")
        End If
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click
        Close()
    End Sub
End Class

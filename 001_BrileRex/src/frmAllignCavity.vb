Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports FenleVio
Imports VESTReadCavityData985.Extensions.classes

''' <summary>
''' Align Cavities: the first cavity is handed in (or picked), the second is picked in the part;
''' OK moves the second cavity's centre onto the first's along the chosen model axis.
''' </summary>
Public Class frmAllignCavity
    Inherits System.Windows.Forms.Form

    Private Shared myInstance As frmAllignCavity
    Private swApp As SldWorks
    Private partDoc As ModelDoc2
    Private lengthUnit As swLengthUnit_e
    Private oFirstCavity As Feature

    Friend WithEvents txtFirstCavity As TextBox
    Friend WithEvents optX As RadioButton
    Friend WithEvents optY As RadioButton
    Friend WithEvents optZ As RadioButton
    Friend WithEvents cmdOK As Button
    Friend WithEvents cmdCancel As Button

    Private Sub New(ByVal value As SldWorks, ByVal oDocument As ModelDoc2, ByVal nLengthUnit As swLengthUnit_e)
        swApp = value
        partDoc = oDocument
        lengthUnit = nLengthUnit
        txtFirstCavity = New TextBox With {.Name = "txtFirstCavity", .Location = New Point(12, 12), .Width = 170, .ReadOnly = True}
        optX = New RadioButton With {.Name = "optX", .Text = "X", .Location = New Point(12, 42), .Checked = True, .AutoSize = True}
        optY = New RadioButton With {.Name = "optY", .Text = "Y", .Location = New Point(62, 42), .AutoSize = True}
        optZ = New RadioButton With {.Name = "optZ", .Text = "Z", .Location = New Point(112, 42), .AutoSize = True}
        cmdOK = New Button With {.Name = "cmdOK", .Text = "OK", .Location = New Point(12, 72)}
        cmdCancel = New Button With {.Name = "cmdCancel", .Text = "Cancel", .Location = New Point(100, 72)}
        Controls.AddRange(New Control() {txtFirstCavity, optX, optY, optZ, cmdOK, cmdCancel})
        Text = "Align Cavities"
        ClientSize = New Size(195, 105)
        FormBorderStyle = FormBorderStyle.FixedDialog
    End Sub

    Public Shared Function GetInstance(ByVal value As SldWorks, ByVal oDocument As ModelDoc2, ByVal nLengthUnit As swLengthUnit_e) As frmAllignCavity
        If myInstance Is Nothing OrElse myInstance.IsDisposed Then myInstance = New frmAllignCavity(value, oDocument, nLengthUnit)
        Return myInstance
    End Function

    Public Sub ShowForm()
        Show(New SolidWorksWindow(CLng(swApp.Frame.GetHWnd())))
    End Sub

    Public Sub ProcessFirstCavitySelection(ByVal oCavity As Feature)
        oFirstCavity = oCavity
        txtFirstCavity.Text = oCavity.Name
        partDoc.ClearSelection2(True)
    End Sub

    ''' <summary>Aligns the selected cavity with the first one; False when either is missing.</summary>
    Public Function AlignSelectedCavity() As Boolean
        Dim oSecond As Feature = TryCast(CType(partDoc.SelectionManager, SelectionMgr).GetSelectedObject6(1, -1), Feature)
        If oFirstCavity Is Nothing OrElse oSecond Is Nothing Then Return False
        Dim oFirstData As New CavityData(swApp, oFirstCavity, partDoc, lengthUnit)
        Dim oSecondData As New CavityData(swApp, oSecond, partDoc, lengthUnit)
        Dim oFirstCenter As MathPoint = Nothing, oSecondCenter As MathPoint = Nothing
        If Not (oFirstData.PrepareCavityForRead() AndAlso oSecondData.PrepareCavityForRead() AndAlso
                oFirstData.CavityCenterModelCord(oFirstCenter) AndAlso oSecondData.CavityCenterModelCord(oSecondCenter)) Then Return False
        Dim arrData() As Double = CType(oSecondCenter.ArrayData, Double()).Clone()
        Dim nAxis As Integer = If(optX.Checked, 0, If(optY.Checked, 1, 2))
        arrData(nAxis) = oFirstCenter.ArrayData(nAxis)
        Dim oMathUtil As MathUtility = swApp.GetMathUtility()
        oSecondData.MoveCavity(oMathUtil.CreatePoint(arrData), True)
        Return True
    End Function

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        If AlignSelectedCavity() Then Close() Else MsgBox("Select the cavity to align.", MsgBoxStyle.Information, "MDTools")
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click
        Close()
    End Sub
End Class

Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports FenleVio
Imports VESTReadCavityData985.Extensions.classes

''' <summary>
''' Move Cavity: moves the cavity (a cavity feature, or the cavity a picked face belongs to) by the
''' distances typed along the model's X, Y and Z axes, in the part's length unit; its centre point
''' moves and the part is rebuilt.
''' </summary>
Public Class frmMove
    Inherits System.Windows.Forms.Form

    Private swApp As SldWorks
    Private partDoc As ModelDoc2
    Private lengthUnit As swLengthUnit_e
    Private oCavityFeature As Feature

    Friend WithEvents txtX As TextBox
    Friend WithEvents txtY As TextBox
    Friend WithEvents txtZ As TextBox
    Friend WithEvents cmdOK As Button
    Friend WithEvents cmdCancel As Button

    Public Sub New(ByVal value As SldWorks, ByVal oDocument As ModelDoc2, ByVal oCavityOrFace As Object, ByVal nLengthUnit As swLengthUnit_e)
        swApp = value
        partDoc = oDocument
        lengthUnit = nLengthUnit
        If TypeOf oCavityOrFace Is Face2 Then
            oCavityFeature = CType(oCavityOrFace, Face2).GetFeature()
        Else
            oCavityFeature = oCavityOrFace
        End If
        txtX = New TextBox With {.Name = "txtX", .Location = New Point(40, 12), .Width = 90, .Text = "0"}
        txtY = New TextBox With {.Name = "txtY", .Location = New Point(40, 40), .Width = 90, .Text = "0"}
        txtZ = New TextBox With {.Name = "txtZ", .Location = New Point(40, 68), .Width = 90, .Text = "0"}
        cmdOK = New Button With {.Name = "cmdOK", .Text = "OK", .Location = New Point(150, 12)}
        cmdCancel = New Button With {.Name = "cmdCancel", .Text = "Cancel", .Location = New Point(150, 42)}
        Controls.AddRange(New Control() {New Label With {.Text = "dX", .Location = New Point(12, 15), .AutoSize = True}, txtX,
                                         New Label With {.Text = "dY", .Location = New Point(12, 43), .AutoSize = True}, txtY,
                                         New Label With {.Text = "dZ", .Location = New Point(12, 71), .AutoSize = True}, txtZ, cmdOK, cmdCancel})
        Text = "Move Cavity"
        ClientSize = New Size(240, 100)
        FormBorderStyle = FormBorderStyle.FixedDialog
        AcceptButton = cmdOK
    End Sub

    Public Sub ShowForm()
        Visible = False
        Show(New SolidWorksWindow(CLng(swApp.Frame.GetHWnd())))
    End Sub

    ''' <summary>Moves the cavity by the typed distances; False when it has no centre or a value is no number.</summary>
    Public Function MoveByOffsets() As Boolean
        If Not (IsNumeric(txtX.Text) AndAlso IsNumeric(txtY.Text) AndAlso IsNumeric(txtZ.Text)) Then Return False
        Dim oData As New CavityData(swApp, oCavityFeature, partDoc, lengthUnit)
        Dim oCenter As MathPoint = Nothing
        If Not oData.PrepareCavityForRead() OrElse Not oData.CavityCenterModelCord(oCenter) Then Return False
        Dim oUtil As New Utility
        Dim arrData() As Double = {oCenter.ArrayData(0) + oUtil.ChangeValueInInternalUnit(CDbl(txtX.Text), lengthUnit),
                                   oCenter.ArrayData(1) + oUtil.ChangeValueInInternalUnit(CDbl(txtY.Text), lengthUnit),
                                   oCenter.ArrayData(2) + oUtil.ChangeValueInInternalUnit(CDbl(txtZ.Text), lengthUnit)}
        Dim oMathUtil As MathUtility = swApp.GetMathUtility()
        oData.MoveCavity(oMathUtil.CreatePoint(arrData), True)
        Return True
    End Function

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        If MoveByOffsets() Then Close() Else MsgBox("Enter the distances as numbers.", MsgBoxStyle.Information, "MDTools")
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click
        Close()
    End Sub
End Class

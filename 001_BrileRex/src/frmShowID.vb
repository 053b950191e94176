Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports FenleVio
Imports VestLocalization
Imports VESTReadCavityData985.Extensions.classes

''' <summary>
''' Show/Hide Cavity ID: Show puts a note with each cavity's component ID at the cavity's centre,
''' Hide removes those notes. The notes are named "CavityID_" and the cavity feature's name.
''' </summary>
Public Class frmShowID
    Inherits System.Windows.Forms.Form

    Private Const NotePrefix As String = "CavityID_"
    Private Shared myInstance As frmShowID
    Private Shared resManager As ResManager
    Private swApp As SldWorks
    Private partDoc As ModelDoc2
    Private lengthUnit As swLengthUnit_e

    Friend WithEvents optShow As RadioButton
    Friend WithEvents optHide As RadioButton
    Friend WithEvents cmdOK As Button
    Friend WithEvents cmdCancel As Button

    Private Sub New(ByVal value As SldWorks, ByVal oDocument As ModelDoc2, ByVal nLengthUnit As swLengthUnit_e)
        swApp = value
        partDoc = oDocument
        lengthUnit = nLengthUnit
        optShow = New RadioButton With {.Name = "optShow", .Text = "Show", .Location = New Point(12, 12), .Checked = True, .AutoSize = True}
        optHide = New RadioButton With {.Name = "optHide", .Text = "Hide", .Location = New Point(12, 38), .AutoSize = True}
        cmdOK = New Button With {.Name = "cmdOK", .Text = "OK", .Location = New Point(110, 10)}
        cmdCancel = New Button With {.Name = "cmdCancel", .Text = "Cancel", .Location = New Point(110, 40)}
        Controls.AddRange(New Control() {optShow, optHide, cmdOK, cmdCancel})
        Text = "Show/Hide Cavity ID"
        ClientSize = New Size(200, 75)
        FormBorderStyle = FormBorderStyle.FixedDialog
        AcceptButton = cmdOK
    End Sub

    Public Shared Sub SetResourceManager(ByVal oResManager As ResManager)
        resManager = oResManager
    End Sub

    Public Shared Function GetInstance(ByVal value As SldWorks, ByVal oDocument As ModelDoc2, ByVal nLengthUnit As swLengthUnit_e) As frmShowID
        If myInstance Is Nothing OrElse myInstance.IsDisposed Then myInstance = New frmShowID(value, oDocument, nLengthUnit)
        Return myInstance
    End Function

    Public Sub ShowForm()
        Show(New SolidWorksWindow(CLng(swApp.Frame.GetHWnd())))
    End Sub

    ''' <summary>Shows or hides the IDs; returns the number of notes made or removed.</summary>
    Public Function ShowHideIDs(ByVal bShow As Boolean) As Integer
        Dim nCount As Integer = 0
        Dim oFeature As Feature = partDoc.FirstFeature()
        Dim colNotes As New List(Of Feature)
        Do While oFeature IsNot Nothing
            If oFeature.Name.StartsWith(NotePrefix) Then colNotes.Add(oFeature)
            oFeature = oFeature.GetNextFeature()
        Loop
        For Each oNote As Feature In colNotes
            oNote.Select2(False, 0)
            partDoc.EditDelete()
            nCount += 1
        Next
        If Not bShow Then Return nCount
        nCount = 0
        Dim oLayout As New LayoutVariables(swApp, partDoc)
        For Each oData As CavityData In oLayout.GetAllCavityDataCollection(swApp, partDoc, lengthUnit)
            Dim oCenter As MathPoint = Nothing
            If oData.CavityCenterModelCord(oCenter) Then
                Dim oNote As Note = partDoc.InsertNote(oData.ComponentID)
                oNote.SetName(NotePrefix & oData.swFeature.Name)
                oNote.GetAnnotation().SetPosition(oCenter.ArrayData(0), oCenter.ArrayData(1), oCenter.ArrayData(2))
                nCount += 1
            End If
        Next
        partDoc.GraphicsRedraw2()
        Return nCount
    End Function

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        ShowHideIDs(optShow.Checked)
        Close()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click
        Close()
    End Sub
End Class

Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports FenleVio

''' <summary>
''' Insert Orifice (from the schematic): the orifice cavity handed in goes onto the cavity picked in
''' the part, merged with it or as its own cavity (optMergeCavities), under the component ID typed;
''' OK runs CavityByRevolution.InsertOrificePlugOnCavityHI. One instance at a time.
''' </summary>
Public Class frmSelectOrificeCavity
    Inherits System.Windows.Forms.Form

    Private Shared myInstance As frmSelectOrificeCavity
    Private swApp As SldWorks
    Private partDoc As ModelDoc2
    Private lengthUnit As swLengthUnit_e
    Private oOrificeCavity As VelviNex.Cavity
    Private oEmbossText As VelviNex.EmbossText

    Public ComponentID As String = ""
    Friend WithEvents txtComponentID As TextBox
    Friend WithEvents optMergeCavities As CheckBox
    Friend WithEvents optSeparateCavity As RadioButton
    Friend WithEvents cmdOK As Button
    Friend WithEvents cmdCancel As Button

    Private Sub New(ByVal value As SldWorks, ByVal oDocument As ModelDoc2, ByVal nLengthUnit As swLengthUnit_e)
        swApp = value
        partDoc = oDocument
        lengthUnit = nLengthUnit
        txtComponentID = New TextBox With {.Name = "txtComponentID", .Location = New Point(110, 12), .Width = 150}
        optMergeCavities = New CheckBox With {.Name = "optMergeCavities", .Text = "Merge with cavity", .Location = New Point(12, 42), .Checked = True, .AutoSize = True}
        optSeparateCavity = New RadioButton With {.Name = "optSeparateCavity", .Text = "Separate cavity", .Location = New Point(140, 42), .AutoSize = True}
        cmdOK = New Button With {.Name = "cmdOK", .Text = "OK", .Location = New Point(110, 72)}
        cmdCancel = New Button With {.Name = "cmdCancel", .Text = "Cancel", .Location = New Point(190, 72)}
        Controls.AddRange(New Control() {New Label With {.Text = "Component ID", .Location = New Point(12, 15), .AutoSize = True},
                                         txtComponentID, optMergeCavities, optSeparateCavity, cmdOK, cmdCancel})
        Text = "Insert Orifice"
        ClientSize = New Size(275, 105)
        FormBorderStyle = FormBorderStyle.FixedDialog
    End Sub

    Public Shared Function GetInstance(ByVal value As SldWorks, ByVal oDocument As ModelDoc2, ByVal nLengthUnit As swLengthUnit_e) As frmSelectOrificeCavity
        If myInstance IsNot Nothing AndAlso Not myInstance.IsDisposed Then Return Nothing
        myInstance = New frmSelectOrificeCavity(value, oDocument, nLengthUnit)
        Return myInstance
    End Function

    ''' <summary>Takes the orifice cavity (the first of oCavity) and its engraving; success tells whether it could be taken.</summary>
    Public Sub PopulateOrificeValue(ByVal strCavNames As String, ByVal strLibName As String, ByVal oCavity() As VelviNex.Cavity,
                                    ByRef success As Boolean, ByVal UseLibraryData As Boolean, ByVal AttachedStampingText As VelviNex.EmbossText)
        success = oCavity IsNot Nothing AndAlso oCavity.Length > 0
        If Not success Then Exit Sub
        oOrificeCavity = oCavity(0)
        oEmbossText = AttachedStampingText
        ComponentID = oOrificeCavity.ComponentID
        txtComponentID.Text = ComponentID
    End Sub

    Public Sub ShowForm()
        Show(New SolidWorksWindow(CLng(swApp.Frame.GetHWnd())))
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        ComponentID = Trim(txtComponentID.Text)
        Dim oCavity As New CavityByRevolution(swApp, partDoc, lengthUnit)
        If oCavity.InsertOrificePlugOnCavityHI(Me, oOrificeCavity, 0, 0, oEmbossText) Then Close()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click
        Close()
    End Sub
End Class

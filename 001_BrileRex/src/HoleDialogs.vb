Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports VestLocalization
Imports FenleVio

''' <summary>
''' Insert Orifice Plug on a cavity: its choices (component ID, merged or separate) are what
''' CavityByRevolution.InsertOrificePlugOnCavity reads.
''' </summary>
Public Class FInsertOrificePlugOnCavity
    Inherits System.Windows.Forms.Form

    Public ComponentID As String = ""
    Friend WithEvents txtComponentID As New TextBox With {.Location = New Point(110, 12), .Width = 150}
    Friend WithEvents optMergeCavities As New CheckBox With {.Text = "Merge with cavity", .Location = New Point(12, 42), .Checked = True, .AutoSize = True}

    Public Sub New()
        Controls.AddRange(New Control() {New Label With {.Text = "Component ID", .Location = New Point(12, 15), .AutoSize = True},
                                         txtComponentID, optMergeCavities})
        Text = "Insert Orifice Plug"
    End Sub
End Class

''' <summary>Insert Offset Hole: the component ID and whether the hole is dimensioned to its parent.</summary>
Public Class FInsertOffsetHole
    Inherits System.Windows.Forms.Form

    Friend WithEvents txtComponentID As New TextBox With {.Location = New Point(110, 12), .Width = 150}
    Friend WithEvents chkISConstrained As New CheckBox With {.Text = "Constrained", .Location = New Point(12, 42), .AutoSize = True}

    Public Sub New()
        Controls.AddRange(New Control() {New Label With {.Text = "Component ID", .Location = New Point(12, 15), .AutoSize = True},
                                         txtComponentID, chkISConstrained})
        Text = "Insert Offset Hole"
    End Sub
End Class

''' <summary>Insert Mounting Hole: the component ID and the distance from the edge.</summary>
Public Class frmInsertMountingHole
    Inherits System.Windows.Forms.Form

    Friend WithEvents txtComponentID As New TextBox With {.Location = New Point(110, 12), .Width = 150}
    Friend WithEvents TextDistEdge As New TextBox With {.Location = New Point(110, 42), .Width = 150}

    Public Sub New()
        Controls.AddRange(New Control() {New Label With {.Text = "Component ID", .Location = New Point(12, 15), .AutoSize = True}, txtComponentID,
                                         New Label With {.Text = "Edge distance", .Location = New Point(12, 45), .AutoSize = True}, TextDistEdge})
        Text = "Insert Mounting Hole"
    End Sub
End Class

''' <summary>
''' Insert Mounting Holes: the number of holes, through or not, the distance from the edges and the
''' hole cavity; OK runs CavityByRevolution.MountingHoles with a mounting-hole form holding them.
''' </summary>
Public Class frmInsetMHnew
    Inherits System.Windows.Forms.Form

    Private Shared myInstance As frmInsetMHnew
    Private Shared resManager As ResManager
    Private swApp As SldWorks
    Private partDoc As ModelDoc2
    Private lengthUnit As swLengthUnit_e

    Public NumberofMH As Integer = 4
    Public PopulateDataFromLibrary As Boolean
    Public oMHoleCavity As VelviNex.Cavity
    Friend WithEvents chkThrough As New CheckBox With {.Text = "Through", .Location = New Point(12, 12), .AutoSize = True}
    Friend WithEvents txtDist As New TextBox With {.Location = New Point(110, 40), .Width = 100}
    Friend WithEvents cmdOK As New Button With {.Text = "OK", .Location = New Point(12, 72)}

    Private Sub New(ByVal value As SldWorks, ByVal oDocument As ModelDoc2, ByVal nLengthUnit As swLengthUnit_e)
        swApp = value
        partDoc = oDocument
        lengthUnit = nLengthUnit
        Controls.AddRange(New Control() {chkThrough, New Label With {.Text = "Edge distance", .Location = New Point(12, 43), .AutoSize = True}, txtDist, cmdOK})
        Text = "Insert Mounting Holes"
    End Sub

    Public Shared Sub SetResourceManager(ByVal oResManager As ResManager)
        resManager = oResManager
    End Sub

    Public Shared Function GetInstance(ByVal value As SldWorks, ByVal oDocument As ModelDoc2, ByVal nLengthUnit As swLengthUnit_e) As frmInsetMHnew
        If myInstance IsNot Nothing AndAlso Not myInstance.IsDisposed Then Return Nothing
        myInstance = New frmInsetMHnew(value, oDocument, nLengthUnit)
        Return myInstance
    End Function

    Public Sub DisplayForm()
        Show(New SolidWorksWindow(CLng(swApp.Frame.GetHWnd())))
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        Dim oHoleForm As New frmInsertMountingHole
        oHoleForm.txtComponentID.Text = If(oMHoleCavity Is Nothing, "", oMHoleCavity.ComponentID)
        oHoleForm.TextDistEdge.Text = txtDist.Text
        If oMHoleCavity IsNot Nothing Then
            Call New CavityByRevolution(swApp, partDoc, lengthUnit).MountingHoles(oHoleForm, oMHoleCavity)
        End If
        Close()
    End Sub
End Class

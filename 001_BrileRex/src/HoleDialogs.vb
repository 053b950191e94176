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
''' Insert Mounting Holes: the number of holes, through or not, the distance from the edges, the
''' component ID and the hole cavity, handed on or chosen from the tooling library's bolt holes; OK
''' runs CavityByRevolution.MountingHoles with a mounting-hole form holding them.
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
    Friend WithEvents txtComponentID As New TextBox With {.Location = New Point(110, 68), .Width = 100}
    Friend WithEvents lstLibraryName As New ListBox With {.Location = New Point(12, 96), .Size = New Size(120, 80)}
    Friend WithEvents lstCavityName As New ListBox With {.Location = New Point(140, 96), .Size = New Size(120, 80)}
    Friend WithEvents cmdOK As New Button With {.Text = "OK", .Location = New Point(12, 184)}
    Private oCavityLibrary As IxmeMex.CavityLibrary

    Private Sub New(ByVal value As SldWorks, ByVal oDocument As ModelDoc2, ByVal nLengthUnit As swLengthUnit_e)
        swApp = value
        partDoc = oDocument
        lengthUnit = nLengthUnit
        Controls.AddRange(New Control() {chkThrough, New Label With {.Text = "Edge distance", .Location = New Point(12, 43), .AutoSize = True}, txtDist,
                                         New Label With {.Text = "Component ID", .Location = New Point(12, 71), .AutoSize = True}, txtComponentID, lstLibraryName, lstCavityName, cmdOK})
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
        If oMHoleCavity IsNot Nothing Then txtComponentID.Text = oMHoleCavity.ComponentID
        Show(New SolidWorksWindow(CLng(swApp.Frame.GetHWnd())))
    End Sub

    ''' <summary>The tooling library's bolt-hole cavities (type BH) are offered as the hole cavity.</summary>
    Private Sub frmInsetMHnew_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Dim strLibraryPath As String = New VESTReadCavityData985.Extensions.classes.LayoutVariables(swApp, partDoc).LibraryPath
        Try
            oCavityLibrary = New IxmeMex.CavityLibrary(strLibraryPath, If(lengthUnit = swLengthUnit_e.swMM, "MM", "INCH"))
            lstLibraryName.Items.AddRange(oCavityLibrary.GetLibraries(False, 0, False, "BH"))
        Catch ex As Exception
            MsgBox(resManager.GetString("InvalidLibraryPath") & strLibraryPath & vbNewLine & resManager.GetString("SpecifyTheCorrectLibraryPath"), MsgBoxStyle.Information, "MDTools")
        End Try
    End Sub

    Private Sub lstLibraryName_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lstLibraryName.SelectedIndexChanged
        lstCavityName.Items.Clear()
        lstCavityName.Items.AddRange(oCavityLibrary.GetCavitiesInALibrary(lstLibraryName.Text, False, 0, False, "BH"))
    End Sub

    Private Sub lstCavityName_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lstCavityName.SelectedIndexChanged
        oMHoleCavity = oCavityLibrary.GetSelectedCavity(lstLibraryName.Text, lstCavityName.Text, Nothing)
    End Sub

    Private Sub frmInsetMHnew_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        If oCavityLibrary IsNot Nothing Then oCavityLibrary.CloseConn()
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        Dim oHoleForm As New frmInsertMountingHole
        oHoleForm.txtComponentID.Text = txtComponentID.Text
        oHoleForm.TextDistEdge.Text = txtDist.Text
        If oMHoleCavity IsNot Nothing Then
            Call New CavityByRevolution(swApp, partDoc, lengthUnit).MountingHoles(oHoleForm, oMHoleCavity)
        End If
        Close()
    End Sub
End Class

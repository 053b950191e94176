' Keeps one form per session that lists the part's cavities by feature name. On Connect, it copies
' a port net name from a previously picked cavity to port 1 of the listed one. The caller sets
' ConnectingCavity, calls ProcessSelectedCavity to show its name, and calls showForm to refill the
' list before showing.
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports VESTReadCavityData985.Extensions.classes

''' <summary>
''' Connects two cavities: the cavity picked first (ConnectingCavity) and the one chosen in the
''' list get the net of the chosen port: the chosen cavity's first port takes the connecting
''' cavity's port net name.
''' </summary>
Public Class frmConnectCavities
    Inherits Form

    Private Shared oInstance As frmConnectCavities
    Private ReadOnly oApp As SldWorks
    Private ReadOnly oPartDoc As ModelDoc2
    Private ReadOnly LengthUnit As swLengthUnit_e
    Public ConnectingCavity As Feature
    Friend WithEvents lblConnecting As New Label With {.Name = "lblConnecting", .Dock = DockStyle.Top}
    Friend WithEvents lstCavities As New ListBox With {.Name = "lstCavities", .Dock = DockStyle.Fill}
    Friend WithEvents txtPort As New TextBox With {.Name = "txtPort", .Dock = DockStyle.Bottom, .Text = "1"}
    Friend WithEvents cmdConnect As New Button With {.Name = "cmdConnect", .Text = "Connect", .Dock = DockStyle.Bottom}

    Private Sub New(ByVal swApp As SldWorks, ByVal oDoc As ModelDoc2, ByVal nLengthUnit As swLengthUnit_e)
        oApp = swApp
        oPartDoc = oDoc
        LengthUnit = nLengthUnit
        Text = "Connect Cavities"
        ' lstCavities is added first, which puts it at the front of the z-order. It is therefore
        ' docked last and fills the space left by the top and bottom controls.
        Controls.AddRange({lstCavities, txtPort, cmdConnect, lblConnecting})
    End Sub

    Public Shared Function GetInstance(ByVal swApp As SldWorks, ByVal oDoc As ModelDoc2, ByVal nLengthUnit As swLengthUnit_e) As frmConnectCavities
        ' A new form is built only when none exists or the last one was disposed. Otherwise the
        ' existing form keeps the document and unit it was first built with.
        If oInstance Is Nothing OrElse oInstance.IsDisposed Then oInstance = New frmConnectCavities(swApp, oDoc, nLengthUnit)
        Return oInstance
    End Function

    Public Sub showForm()
        lstCavities.Items.Clear()
        For Each oCavity As CavityData In New LayoutVariables(oApp, oPartDoc).GetAllCavityDataCollection(oApp, oPartDoc, -1)
            lstCavities.Items.Add(oCavity.swFeature.Name)
        Next
        Show()
    End Sub

    ''' <summary>Takes the picked cavity as the one to connect from.</summary>
    Public Sub ProcessSelectedCavity()
        lblConnecting.Text = If(ConnectingCavity Is Nothing, "", ConnectingCavity.Name)
    End Sub

    Private Sub cmdConnect_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdConnect.Click
        If ConnectingCavity Is Nothing OrElse lstCavities.SelectedItem Is Nothing Then Exit Sub
        Dim oFrom As New CavityData(oApp, ConnectingCavity, oPartDoc, LengthUnit)
        Dim oTo As New CavityData(oApp, oPartDoc.FeatureByName(CStr(lstCavities.SelectedItem)), oPartDoc, LengthUnit)
        ' Val reads a leading number and gives 0 for text without one, so empty or non-numeric
        ' text yields port 1, while "3" yields 3.
        Dim nPort As Integer = Math.Max(1, CInt(Val(txtPort.Text)))
        If Not oFrom.PrepareCavityForRead() OrElse Not oTo.PrepareCavityForRead() Then Exit Sub
        ' Only port 1 of the chosen cavity is changed, whatever port was read from the connecting
        ' cavity.
        oTo.SetPortNetName(1, oFrom.GetPortNetName(nPort))
        Close()
    End Sub

End Class

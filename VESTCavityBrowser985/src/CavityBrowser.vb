Imports SolidWorks.Interop.sldworks

''' <summary>
''' The MDTools browser: a tree of the active part's cavity features (those holding a cavity
''' attribute). UpdateBrowser refreshes it, unless updates are deferred (differUpdate) while a
''' command changes many cavities.
''' </summary>
Public Class CavityBrowser
    Inherits UserControl

    Private ReadOnly swApp As SldWorks
    Friend ReadOnly tvCavities As New TreeView With {.Dock = DockStyle.Fill}

    Public Property differUpdate As Boolean

    Public Sub New(ByVal oApp As SldWorks)
        swApp = oApp
        Controls.Add(tvCavities)
    End Sub

    Public Sub UpdateBrowser()
        If differUpdate Then Exit Sub
        tvCavities.Nodes.Clear()
        Dim oDoc As ModelDoc2 = TryCast(swApp.ActiveDoc, ModelDoc2)
        If oDoc Is Nothing Then Exit Sub
        Dim oFeature As Feature = oDoc.FirstFeature()
        Do While oFeature IsNot Nothing
            Dim oSubFeature As Feature = oFeature.GetFirstSubFeature()
            Do While oSubFeature IsNot Nothing
                If oSubFeature.GetTypeName() = "Attribute" Then
                    tvCavities.Nodes.Add(oFeature.Name, oFeature.Name)
                    Exit Do
                End If
                oSubFeature = oSubFeature.GetNextSubFeature()
            Loop
            oFeature = oFeature.GetNextFeature()
        Loop
    End Sub
End Class

Imports Autodesk.AutoCAD.Runtime

''' <summary>The plug-in's start: when the host loads HyDrawCAD, its event handler begins to watch the drawings.</summary>
Public Class HyDrawCADApplication
    Implements IExtensionApplication

    Public Shared EventHandler As HyDrawEventHandler

    Public Sub Initialize() Implements IExtensionApplication.Initialize
        EventHandler = New HyDrawEventHandler()
    End Sub

    Public Sub Terminate() Implements IExtensionApplication.Terminate
    End Sub
End Class

Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst

''' <summary>Cut and Paste: the copy dialog, moving the cavity (the source is removed).</summary>
Public Class frmCutPaste
    Inherits frmCopyCavity

    Private Shared myInstance As frmCutPaste

    Private Sub New(ByVal value As SldWorks, ByVal oDocument As ModelDoc2, ByVal nLengthUnit As swLengthUnit_e)
        MyBase.New(value, oDocument, nLengthUnit)
        bCutCavity = True
        Text = "Cut and Paste Cavity"
    End Sub

    Public Shared Shadows Function GetInstance(ByVal value As SldWorks, ByVal oDocument As ModelDoc2, ByVal nLengthUnit As swLengthUnit_e) As frmCutPaste
        If myInstance Is Nothing OrElse myInstance.IsDisposed Then myInstance = New frmCutPaste(value, oDocument, nLengthUnit)
        Return myInstance
    End Function
End Class

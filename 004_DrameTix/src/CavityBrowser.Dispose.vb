Imports System.Xml.Serialization
Imports HyDrawCAD.Utility
Imports HyDrawCAD.Common
Imports HyDrawCAD.NetList

Partial Public Class CavityBrowser
    Inherits System.Windows.Forms.UserControl

    'UserControl 重寫 Dispose，以清除元件清單。
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        ' Cleanup beyond the base class runs only on an explicit Dispose call; when Disposing is
        ' False, as from a finalizer, only MyBase.Dispose runs, because other managed objects may
        ' already be gone.
        If Disposing Then
            ' UserControl_Terminate runs before components is disposed, so anything it does still
            ' sees the designer-created components alive.
            UserControl_Terminate()

            ' components stays Nothing when the designer created no container-held component, and
            ' this check keeps Dispose from failing in that case.
            If components IsNot Nothing Then
                components.Dispose()
            End If

        End If
        ' Base disposal runs on both paths, so the control's own resources are released whether or
        ' not Disposing is True.
        MyBase.Dispose(Disposing)
    End Sub

    '為 Windows Form 設計工具的必要項

    Public WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    ''' <summary>
    ''' These Private menu fields can be reached only from code inside CavityBrowser, including its
    ''' other partial declarations, unlike the Friend items that other code in the assembly can
    ''' reach.
    ''' </summary>
    Private WithEvents mnu_EditStamp As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents mnu_DeleteStamp As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents mnu_AlignStamp As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents mnu_EditOring As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents mnu_DeleteOring As System.Windows.Forms.ToolStripMenuItem

    ''' <summary>
    ''' Being Shared, this flag holds one value for every CavityBrowser instance; it starts False
    ''' and keeps that value until some code assigns it.
    ''' </summary>
    Public Shared IsMDToolsLibAvail As Boolean = False

End Class

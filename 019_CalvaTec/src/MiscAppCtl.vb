Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput

Public Class MiscAppCtl
    Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' read settings from the configuration
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub MiscellaneousAppSettings()
        ' Any exception stops the copy at the failing line without a message, so the boxes after
        ' it keep whatever state they had.
        Try
            ChkCommandLine.Checked = oConfig.UseCommandLine
            ChkExplorerLoadbehavior.Checked = oConfig.ExplorerLoadAtStartup
            ChkPropertyLoadbehavior.Checked = oConfig.PropertyManagerLoadAtStartup

            ChkISOElementLoad.Checked = oConfig.ISOElementLoadAtStartup
            ' The designer caption is replaced by the localized resource text each time settings
            ' are read.
            ChkISOElementLoad.Text = resManager.GetString("IsoElementsInSymbolEditor")
        Catch ex As Exception
        End Try
    End Sub
End Class

Imports HyDrawCAD2024_Utility
Imports HyDrawCAD2024_Utility.FileUtil
Imports HyDrawCAD2024_Utility.Common
Imports HyDrawCAD2024_Utility.Settings


Imports System.Security.Cryptography
Imports HyDraw_Localization

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class NewfSettings
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents ExtrnalPortCtl1 As ExtrnalPortCtl
    Friend WithEvents ConnectionAppCtl1 As ConnectionAppCtl
    Friend WithEvents BallloonCtl1 As BallloonCtl
    Friend WithEvents ItemIDCtl1 As ItemIDCtl
    Friend WithEvents UnitsCtl1 As UnitsCtl
    Friend WithEvents ApplicationCtl1 As ApplicationCtl
    Friend WithEvents MdToolsLibraryCtl1 As MDToolsLibraryCtl
    Friend WithEvents DrawingTemplateCtl1 As DrawingTemplateCtl
    Friend WithEvents PropertyDisplayCtl1 As PropertyDisplayCtl
    Friend WithEvents InternetSettingCtl1 As InternetSettingCtl
    Friend WithEvents ConnectionDocCtl1 As ConnectionDocCtl1
    Friend WithEvents MiscDocClt1 As MiscDocClt
    Friend WithEvents GaugePortCtl1 As GaugePortCtl
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents MiscAppCtl1 As MiscAppCtl
    Friend WithEvents ListsCtl1 As ListsCtl
    Friend WithEvents SearchCriteriaCtl1 As SearchCriteriaCtl
    Friend WithEvents Panel2 As System.Windows.Forms.Panel

    ''' <summary>
    ''' Holds the enum's zero value until it is assigned.
    ''' </summary>
    Dim AppUnitType As EnumUnitType

    ''' <summary>
    ''' These start at 0 and False, so any check made before they are set sees the defaults.
    ''' </summary>
    Private selectedTabIndex As Integer
    Private isInitialise As Boolean
    Private IsProxyConn As Boolean
    Private encryptor As ICryptoTransform
    Private IsProxyAuth As Boolean

#Region "Properties of settings"

    Private _SettingName As String

#End Region

    ''' <summary>
    ''' Shared, so one table serves every instance of the form and keeps its contents after the form
    ''' is closed; it is Nothing until assigned.
    ''' </summary>
    Public Shared oprop As DataTable

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Finally makes sure the base Dispose always runs, even if disposing the components
        ' throws.
        Try
            ' Components are released only on an explicit Dispose (disposing True), never from the
            ' finalizer path. The Nothing check covers a form that has no container.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class

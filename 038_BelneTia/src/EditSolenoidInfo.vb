#Region "Imports Directives"
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

#End Region

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class EditSolenoidInfo
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Try/Finally makes sure the base form's Dispose still runs if disposing the component
        ' container throws.
        Try
            ' The container is released only on an explicit Dispose call, where disposing is True;
            ' on the finalizer path other managed objects are left alone.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents DGVSolenoidName As System.Windows.Forms.DataGridView
    Friend WithEvents txtFunction As System.Windows.Forms.TextBox
    Friend WithEvents ButtModifyFunc As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents butAddSelected As System.Windows.Forms.Button
    Friend WithEvents LbFunctions As System.Windows.Forms.ListBox
    Friend WithEvents ButtAddFunc As System.Windows.Forms.Button
    Friend WithEvents Description As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents IsVisible As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColID As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewCheckBoxColumn1 As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents SubSysInfo As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents GroupLineFunction As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label

    #Region "Public/Friend Properties"
    ''' <summary>
    ''' Shared, so a single value is held for the whole class and not one per dialog.
    ''' </summary>
    Private Shared myInstance As EditSolenoidInfo
    Private visSymbolShape As Entity
#End Region

    #Region "Private Members"
    ''' <summary>
    ''' Fields declared with Dim in a class are Private; until they are set, the Integer and Double
    ''' fields hold 0.
    ''' </summary>
    Dim layerIndex As Integer
    Dim TextSize As Double
    Dim TextSizeIU As Double
    Private oHydSettings As HyDrawCAD2024_Utility.Settings


    ''' <summary>
    ''' Shared and set to 0 only once when the class is initialised, so its value carries over
    ''' between instances of the dialog in the same process.
    ''' </summary>
    Public Shared SolNum As Integer = 0
    Private SubChBlocRef As BlockReference
    ''' <summary>
    ''' ObjectId is a structure and can never be Nothing; until it is assigned it holds its default
    ''' value.
    ''' </summary>
    Private SelectedSymbolsId As ObjectId
    Private oSymbolProperty As ObvaRia.SymbolProperty
    Private Const strItemIDTag As String = "ITEM#"

    Private acDoc As Document

    #End Region
End Class

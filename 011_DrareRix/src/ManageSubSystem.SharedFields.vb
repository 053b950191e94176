Imports VestLocalization
Imports HyDrawCADUtility.DataGridView
Imports HyDrawCAD.TracerControl
Imports HyDrawCAD.drawingData
Imports HyDrawCAD.BasicFunction
Imports HyDrawCADUtility
Imports System.ComponentModel
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports HyDrawCAD.UpgradeEquipmentId
Imports HyDrawCAD.HyDrawCADUpgrade

Partial Public Class ManageSubSystem
    Inherits System.Windows.Forms.UserControl

    'Required by the Windows Form Designer

    ''' <summary>
    ''' These fields are Shared, so every instance of the control reads and writes the same values,
    ''' and they outlive any single instance, since Dispose never resets them.
    ''' </summary>
    Private Shared IsSelectionAddedHandler As Boolean = False
    Private Shared TextSymbolReplace As String = String.Empty
    Private Shared ClearPortData As Boolean = False
    ''' <summary>
    ''' This field and the public ones below it can be read and changed directly by code outside the
    ''' control, with no property or event in between.
    ''' </summary>
    Public Shared isInitialize As Boolean = False
    Private Shared PortText As String = String.Empty
    ''' <summary>
    ''' Unlike the other string fields, this one starts as Nothing rather than String.Empty, so a
    ''' test for empty text alone does not match its initial value.
    ''' </summary>
    Private Shared IsReplaceIncludedInPartList As String = Nothing
    Public Shared ComponentType As String = String.Empty
    Public Shared SearchedFrom As String = String.Empty
    Public Shared mvrDrawingName As String = String.Empty
    Public Shared strGifFilename As String = String.Empty
    Public Shared StrSymbolName As String = String.Empty
    Public Shared IsOpenForEdit As Boolean = False
    Public Shared Scalefactor As Double = 0

    'ManageSubSystem overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes sure base disposal still runs if disposing the container throws.
        Try
            ' The container is released only on explicit disposal, and is skipped when it was
            ' never assigned.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class

Imports Autodesk.AutoCAD.ApplicationServices

Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk
Imports Autodesk.AutoCAD.Runtime

Imports Autodesk.AutoCAD.EditorInput
Imports System.Drawing
Imports System.Runtime.InteropServices

Imports ObvaRia.Utility
Imports HyDrawCAD2024_Utility.modMain
Imports VestLocalization

Imports Autodesk.AutoCAD


Imports System.Xml.Serialization
Imports System.ComponentModel


Imports Autodesk.AutoCAD.GraphicsInterface


Imports System.Drawing.Drawing2D

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class ManagePort
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Try/Finally makes MyBase.Dispose run even if disposing the component container
        ' throws, so the control's window handle and base resources are still released.
        Try
            ' Managed components are disposed only on an explicit Dispose call. When disposing is
            ' False the call comes from finalization, where other managed objects may already be
            ' finalized. The components field may also be Nothing if none were created.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets event procedures bind to these designer controls through Handles clauses,
    ''' and reassigning a field moves those handlers to the new object. Each field holds Nothing
    ''' until assigned.
    ''' </summary>
    Friend WithEvents ImageTab As System.Windows.Forms.ImageList
    Friend WithEvents SplitContainerLibrary As System.Windows.Forms.SplitContainer
    Friend WithEvents TextParameter1Com As System.Windows.Forms.ComboBox

    Friend WithEvents PanelLibraryLabel As System.Windows.Forms.Panel
    Friend WithEvents LblModelCode As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents ToolStripButton1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton2 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton3 As System.Windows.Forms.ToolStripButton
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox
    Friend WithEvents PanelMain As System.Windows.Forms.Panel
    Friend WithEvents LblHelpManage As System.Windows.Forms.Label
    Friend WithEvents LblResultStatus As System.Windows.Forms.Label

    ''' <summary>
    ''' ExactSpelling makes the runtime bind to the SendMessageA export by that exact name, with no
    ''' A or W suffix probing. SetLastError keeps the Win32 error code for Marshal.GetLastWin32Error
    ''' after the call.
    ''' </summary>
    <DllImport("User32", CharSet:=CharSet.Ansi, SetLastError:=True, ExactSpelling:=True)> _
    Private Shared Function SendMessageA(ByVal hWnd As IntPtr, ByVal m As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr
    End Function

    ''' <summary>
    ''' Returns the handle of the window that had focus before, or zero on failure. The same
    ''' ExactSpelling and SetLastError rules apply as for SendMessageA.
    ''' </summary>
    <DllImport("user32", CharSet:=CharSet.Ansi, SetLastError:=True, ExactSpelling:=True)> _
       Public Shared Function SetFocus(ByVal hwnd As IntPtr) As IntPtr
    End Function

    ''' <summary>
    ''' Shared fields hold one value for every ManagePort instance in the process, so a change made
    ''' through one panel is seen by all. This flag starts False.
    ''' </summary>
    Private Shared IsSelectionAddedHandler As Boolean = False

    Private Shared TextSymbolReplace As String = String.Empty

    ''' <summary>
    ''' As an instance field, this gives each panel its own document reference, unlike the Shared
    ''' state around it.
    ''' </summary>
    Dim BaseDoc As Autodesk.AutoCAD.ApplicationServices.Document

    Public Shared isInitialize As Boolean = False

    ''' <summary>
    ''' These start as String.Empty rather than Nothing, so members such as Length or Trim can be
    ''' called on them before any assignment.
    ''' </summary>
    Public Shared ComponentType As String = String.Empty
    Public Shared SearchedFrom As String = String.Empty
    Public Shared mvrDrawingName As String = String.Empty
    Public Shared strGifFilename As String = String.Empty

    Public Shared StrSymbolName As String = String.Empty
    Public Shared IsOpenForEdit As Boolean = False
    ''' <summary>
    ''' Zero until assigned, so any code that reads it first gets 0.0.
    ''' </summary>
    Public Shared Scalefactor As Double = 0.0

    ''' <summary>
    ''' Unlike the strings above, these are Nothing until assigned.
    ''' </summary>
    Private Shared symbolLibPath As String
    Private Shared SubSystemLibPath As String

    Private Shared DrawingSettings As HyDrawCAD2024_Utility.Settings
    Dim oUtility As HyDrawCAD2024_Utility.CUtility

    Private Shared JalnoVikLicenceSerialNo As String

    Private Shared oSymbolProperty As ObvaRia.SymbolProperty

    Private Shared SelectedSymbolName As String

    Private Shared AskForSymbolInsertionPoint As Boolean
    ''' <summary>
    ''' Point3d is a structure, so before assignment this is the origin with X, Y and Z all zero,
    ''' never Nothing.
    ''' </summary>
    Private Shared SymbolInsertionPoint As Point3d
    Dim MsgCaption As String

    Private Shared SelectedModelCode As String
    Private Shared SelectedSubSystemModelCode As String

    Public Shared SelectedLibraryName As String

    Private Applicationid As Integer
    Dim oApplication As String

    Dim oCNodeData As CNodeData
    Dim LibraryName As String
    Dim DiskID As String
    Dim IsEvalVersion As Boolean

    Dim KeyPressed As System.Windows.Forms.Keys

    Dim InsertStatusMsg As String
    Dim InsertSelectedStatusMsg As String

    Private Shared resManager As VestLocalization.ResManager
    Dim ErrorinConnection As Boolean

    Dim gph As Graphics
    Dim SelectedEntities As ObjectId()


    ''' <summary>
    ''' Both Integers are 0 until assigned and, being Shared, are common to every instance.
    ''' </summary>
    Public Shared LibraryID As Integer
    Public Shared mvrFolderID As Integer    'Folder ID
    Private TopLevelLibraryPath As String

    Dim mDroptarget As MyDropTarget
    Dim oWindow As Autodesk.AutoCAD.Windows.Window


    Dim DragSelectedNode As System.Windows.Forms.TreeNode

    ''' <summary>
    ''' These Win32 values are typed as Integer, so passing them to SendMessageA needs a conversion
    ''' to IntPtr for wParam and lParam.
    ''' </summary>
    Private Const TVM_SETEXTENDEDSTYLE As Integer = 4396
    Private Const TVS_EX_DOUBLEBUFFER As Integer = 4

    ''' <summary>
    ''' A Shared reference keeps the instance reachable, so it is not garbage collected while this
    ''' field points at it.
    ''' </summary>
    Public Shared myInstance As ManagePort

    Dim strDwgName As String

End Class

Imports HyDrawControls
Imports HyDrawCAD2024_Utility
Imports VestLocalization
Imports Microsoft.Office.Interop
Imports System.Runtime.InteropServices
Imports System.linq
Imports HyDrawCAD.XData.XData
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports HyDrawCAD2024DataInterface

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class ListsCtl
    Inherits System.Windows.Forms.UserControl

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Panel13 As System.Windows.Forms.Panel
    Friend WithEvents Pipe_RbtnNoHeader As System.Windows.Forms.RadioButton
    Friend WithEvents Panel14 As System.Windows.Forms.Panel
    Friend WithEvents HoseConn_RbtnNoHeader As System.Windows.Forms.RadioButton
    Friend WithEvents Panel15 As System.Windows.Forms.Panel
    Friend WithEvents HoseAssembly_RbtnNoHeader As System.Windows.Forms.RadioButton
    Friend WithEvents Panel16 As System.Windows.Forms.Panel
    Friend WithEvents Net_RbtnNoHeader As System.Windows.Forms.RadioButton
    Friend WithEvents Panel17 As System.Windows.Forms.Panel
    Friend WithEvents Actuation_RbtnNoHeader As System.Windows.Forms.RadioButton
    Friend WithEvents Panel18 As System.Windows.Forms.Panel
    Friend WithEvents Design_RbtnNoHeader As System.Windows.Forms.RadioButton
    Friend WithEvents lblListFormatName As System.Windows.Forms.Label

    ''' <summary>
    ''' Base of the TreeView message range. TreeView messages are numbered from here.
    ''' </summary>
    Private Const TV_FIRST As Integer = &H1100
    ''' <summary>
    ''' In a TVITEM mask, this flag tells the tree that the state and stateMask members are valid.
    ''' Members not named in the mask are ignored.
    ''' </summary>
    Private Const TVIF_STATE As Integer = &H8
    ''' <summary>
    ''' The state image index sits in bits 12 to 15 of the item state, so index n is written as n
    ''' shifted left by 12. For example, 1 gives &amp;H1000 and 2 gives &amp;H2000. Index 0 means
    ''' the node shows no state image.
    ''' </summary>
    Private Const TVIS_STATEIMAGEMASK As Integer = &HF000
    ''' <summary>
    ''' &amp;H1100 + 63 = &amp;H113F, the wide-character set-item message. This matches the
    ''' SendMessageW entry point that CharSet.Auto selects on current Windows, so any text in the
    ''' TVITEM is read as UTF-16.
    ''' </summary>
    Private Const TVM_SETITEM As Integer = TV_FIRST + 63

    ''' <summary>
    ''' lParam is ByRef, so the address of the TVITEM is passed, which is what TVM_SETITEM expects.
    ''' hwnd must be the tree's Handle, and hItem must name one of its nodes. The call returns zero
    ''' on failure, and SetLastError lets Marshal.GetLastWin32Error read the reason afterwards.
    ''' </summary>
    <DllImport("User32.dll", EntryPoint:="SendMessage", CharSet:=CharSet.Auto, SetLastError:=True)> Private Shared Function SendMessage(ByVal hwnd As IntPtr, ByVal msg As Integer, ByVal wParam As IntPtr, ByRef lParam As TVITEM) As Integer
    End Function

    ''' <summary>
    ''' Shared, so every ListsCtl instance uses one ResManager. Assigning it from any instance
    ''' replaces it for all of them.
    ''' </summary>
    Private Shared resManager As ResManager
    Private ListSettings As ListSettings

    ''' <summary>
    ''' Defaults to False until assigned, so anything decided from it before then takes the False
    ''' branch.
    ''' </summary>
    Private oMetric As Boolean
    ''' <summary>
    ''' Nothing until assigned.
    ''' </summary>
    Private msgCaption As String


End Class

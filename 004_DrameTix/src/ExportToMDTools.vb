Imports VESTDB_Utility
Imports HyDrawCAD_ManifoldInterface
Imports HyDrawCAD
Imports VelviNex
Imports VestLocalization
Imports rap = Autodesk.AutoCAD.Runtime
Imports acApl = Autodesk.AutoCAD.ApplicationServices
Imports AcBlkTbl = Autodesk.AutoCAD.DatabaseServices.BlockTable
Imports AcBlkTblRec = Autodesk.AutoCAD.DatabaseServices.BlockTableRecord
Imports Utility = HyDrawCAD_Utility.Utility
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class ExportToMDTools
    Inherits System.Windows.Forms.UserControl

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents TxtMDToolsPath As System.Windows.Forms.TextBox
    Friend WithEvents BtnBrowse As System.Windows.Forms.Button
    ''' <summary>
    ''' FolderBrowserDialog.SelectedPath is only meaningful when ShowDialog returns DialogResult.OK.
    ''' On Cancel it keeps whatever it held before.
    ''' </summary>
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents Label5 As System.Windows.Forms.Label

    ''' <summary>
    ''' Class-level Dim fields are Private to this class. Until they are assigned, object fields
    ''' hold Nothing, numeric fields hold 0, Booleans hold False and Strings hold Nothing rather
    ''' than an empty string.
    ''' </summary>
    Dim hydInsertSymb As ObvaRia.SymbolProperty
    Dim userName As String
    Dim password As String
    Dim TotNoOfCompCatridges As Integer
    Dim TotNoOfCompValves As Integer
    Dim DesignCostPerWorkingPort As Double
    ''' <summary>
    ''' Integer-only arithmetic on these factors throws OverflowException past 2,147,483,647,
    ''' because Visual Basic checks integer overflow by default. When combined with a Double such as
    ''' DesignCostPerWorkingPort, the result widens to Double; for example, 3 * 12.5 gives 37.5.
    ''' </summary>
    Dim ThroughHoleCostFacter As Integer
    Dim RevisionCostFacter As Integer
    Dim CurrencySymbol As String
    Dim OverDraftLimit As Double
    Dim AccountBalance As Double
    Dim TotalBlockDesignCost As Double
    Dim CavitiesDetailsTable As DataTable
    ''' <summary>
    ''' A Visual Basic Collection is 1-based, so its first item is at index 1. Index 0, or an index
    ''' above Count, throws instead of returning Nothing.
    ''' </summary>
    Dim SlipInInserts As Collection
    Dim MDToolsLibraryPath As String
    Dim MountingHoleCavityName As String
    Dim acDoc As acApl.Document
    ''' <summary>
    ''' These three names are compile-time String constants. Any code that reads or writes data
    ''' under them has to use exactly these spellings.
    ''' </summary>
    Const QMUserDataAppName As String = "QuickManifoldsProperties"
    Dim mvarWallSameNet As Double
    Dim mvarWallNoseToSide As Double
    ''' <summary>
    ''' A Short holds -32768 to 32767. Assigning a wider value to it without a range check throws
    ''' OverflowException.
    ''' </summary>
    Dim mvarDrillDepthOption As Short
    Dim mvarLSSinkIncrement As Double
    ''' <summary>
    ''' AutoCAD ObjectIds are valid only for the drawing database in the current session. The IDs
    ''' held in these collections must not be saved and reused after the drawing is reopened;
    ''' handles are the persistent form.
    ''' </summary>
    Dim UnconnectedsymolId As Autodesk.AutoCAD.DatabaseServices.ObjectIdCollection
    Dim ManifoldLists As Autodesk.AutoCAD.DatabaseServices.ObjectIdCollection

#Region "Localization"
    ''' <summary>
    ''' Being Shared, one ResManager serves every instance of this control. It stays Nothing until
    ''' some code assigns it.
    ''' </summary>
    Private Shared resManager As VestLocalization.ResManager
#End Region

    ''' <summary>
    ''' GWL_STYLE (-16) is the Win32 index that makes SetWindowLong read or replace a window's style
    ''' bits.
    ''' </summary>
    Private Const GWL_STYLE As Integer = (-16)
    ''' <summary>
    ''' WS_CHILD (0x40000000) and WS_VISIBLE (0x10000000) are Win32 style flags. They are combined
    ''' with Or to give a style for a visible child window.
    ''' </summary>
    Private Const WS_CHILD As Integer = 1073741824
    Private Const WS_VISIBLE As Integer = 268435456

    ''' <summary>
    ''' FindWindowA uses ANSI strings and returns zero when no top-level window matches. Passing
    ''' Nothing for the class or the title lets that argument match any window.
    ''' </summary>
    Private Declare Function FindWindow Lib "user32" Alias "FindWindowA" (ByVal lpClassName As String, ByVal lpWindowName As String) As Long
    ''' <summary>
    ''' SetWindowLongA returns the previous value stored at nIndex, or zero on failure. Writing a
    ''' whole new style replaces every existing style bit, not only the ones being set.
    ''' </summary>
    Private Declare Function SetWindowLong Lib "user32" Alias "SetWindowLongA" (ByVal hWnd As Integer, ByVal nIndex As Integer, ByVal dwNewLong As Integer) As Integer
    ''' <summary>
    ''' SetParent is Public, unlike the other two declarations. It returns the handle of the
    ''' window's previous parent, or zero when reparenting fails.
    ''' </summary>
    Public Declare Function SetParent Lib "user32" (ByVal hWndChild As Integer, ByVal hWndNewParent As Integer) As Integer

End Class

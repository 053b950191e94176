Option Explicit On
Imports VestLocalization
''' <summary>
''' Lets the user pick parts list columns and starts with the current picks already ticked. The
''' constructor stores the caller's Columns array and translates the captions through the shared
''' ResManager, so SetResourceManager must run before any instance is built. On Load, the model
''' property list and the design property list are bound to DataTables, and an item is ticked when
''' its internal name matches a selected column; the Quantity box is ticked when a selected column
''' is named "Quantity". Every check change enables OK. The caller reads the result after the dialog
''' returns OK.
''' </summary>
Public Class DSelectPartColumns

    Private selectedCollection As Collection
    Private selColumns() As Columns
    Private Shared resManager As ResManager

    Public Shared Sub SetResourceManager(ByVal oResourceManager As ResManager)
        resManager = oResourceManager
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub FChooseColumns_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ChkQuantity.Checked = False
        ' Binding a DataTable makes each item a DataRowView, so Item(1) below is the row's second
        ' column, which must hold the same internal names as the Columns array.
        Dim table As DataTable = GetComponentDataObject.GetProperties()
        Me.CheckedListBox1.DataSource = table
        Me.CheckedListBox1.DisplayMember = "DisplayName"
        Me.CheckedListBox1.ValueMember = "InternalName"
        ' Nothing or empty-named entries are skipped, and Exit For stops at the first match. The
        ' Quantity box is ticked by its own pass over the selected columns, whatever the table holds.
        For count As Integer = 0 To selColumns.Length - 1
            If selColumns(count) IsNot Nothing AndAlso selColumns(count).InternalName = "Quantity" Then ChkQuantity.Checked = True
        Next
        For counter As Integer = 0 To CheckedListBox1.Items.Count - 1
            For count As Integer = 0 To selColumns.Length - 1
                If selColumns(count) Is Nothing Then Continue For
                If selColumns(count).InternalName <> String.Empty Then
                    If selColumns(count).InternalName = "Quantity" Then
                        ChkQuantity.Checked = True
                    Else
                        If CheckedListBox1.Items(counter).Item(1).ToString = selColumns(count).InternalName Then
                            ' SetItemChecked raises ItemCheck, so preselecting any item also
                            ' enables OK.
                            CheckedListBox1.SetItemChecked(counter, True)
                            Exit For
                        End If
                    End If

                End If
            Next
        Next
        ' The design list is matched the same way but has no Quantity case; a "Quantity" entry
        ' simply matches nothing here.
        Dim designtable As DataTable = GetComponentDataObject.GetDesignProperties()
        chkListDesignProps.DataSource = designtable
        chkListDesignProps.DisplayMember = "DisplayName"
        chkListDesignProps.ValueMember = "InternalName"
        For counter As Integer = 0 To chkListDesignProps.Items.Count - 1
            Debug.Print(chkListDesignProps.Items(counter).Item(1).ToString)
            For count As Integer = 0 To selColumns.Length - 1
                If selColumns(count) Is Nothing Then Continue For
                If selColumns(count).InternalName <> String.Empty Then
                    If chkListDesignProps.Items(counter).Item(1).ToString = selColumns(count).InternalName Then
                        chkListDesignProps.SetItemChecked(counter, True)
                        Exit For
                    End If
                End If
            Next
        Next

        ' Both lists get an item height of the form font height plus 4, e.g. 13 + 4 = 17 pixels.
        ' The list handles already exist during Load.
        Dim horizontalExtent As Integer = Me.Font.Height + 4
        SendMessageByNum(CheckedListBox1.Handle, Me.lB_SETITEMHEIGHT, 0, horizontalExtent)
        SendMessageByNum(chkListDesignProps.Handle, Me.lB_SETITEMHEIGHT, 0, horizontalExtent)
    End Sub

    Public Sub New(ByVal oColumn() As Columns)
        MyBase.New()
        InitializeComponent()
        ' Load reads this array's Length, so it must not be Nothing by the time the form is shown.
        selColumns = oColumn
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)

    End Sub


    ''' <summary>
    ''' ItemCheck fires before the new state is applied, so this handler only enables OK and never
    ''' disables it.
    ''' </summary>
    Private Sub CheckedListBox1_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles CheckedListBox1.ItemCheck
        OK_Button.Enabled = True
    End Sub

    Private Sub chkListDesignProps_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles chkListDesignProps.ItemCheck
        OK_Button.Enabled = True
    End Sub

    ''' <summary>
    ''' Shared by both lists: OK stays enabled only while either list has a checked item. The
    ''' Quantity box is not counted here.
    ''' </summary>
    Private Sub CheckedListBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckedListBox1.SelectedIndexChanged, chkListDesignProps.SelectedIndexChanged
        If CheckedListBox1.CheckedItems.Count > 0 Then
            OK_Button.Enabled = True
        Else
            If chkListDesignProps.CheckedItems.Count > 0 Then
                OK_Button.Enabled = True
            Else
                OK_Button.Enabled = False
            End If
        End If

    End Sub

    Private Sub DSelectColumns_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        HyDrawCAD2024_Utility.CUtility.GetFormLocationAsPerScreen(Me)
    End Sub

    Private Sub ChkQuantity_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkQuantity.CheckedChanged
        OK_Button.Enabled = True
    End Sub

    ''' <summary>
    ''' Win32 list box message that sets the item height, sent through SendMessageA below.
    ''' </summary>
    Private Const lB_SETITEMHEIGHT As Integer = &H1A0
    Private Declare Function SendMessageByNum Lib "user32" Alias "SendMessageA" (ByVal hwnd As IntPtr, ByVal wMsg As UInteger, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr

End Class
